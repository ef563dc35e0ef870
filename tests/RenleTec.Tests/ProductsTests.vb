Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>
''' Rows the product, stock and price tests share: made through the project's own stock, model and
''' category jobs, or, for tables no job of the code fills, by a parameterised INSERT.
''' </summary>
Friend Module ProductsData

    ''' <summary>
    ''' Looks up the connection string in two steps: the session value "DBConnection" names an
    ''' appSettings key, and that key's value is returned. It needs a current HTTP context with a
    ''' session; if the session entry is missing, ToString throws a NullReferenceException.
    ''' </summary>
    Function Connection() As String
        Return ConfigurationManager.AppSettings(HttpContext.Current.Session("DBConnection").ToString())
    End Function

    ''' <summary>Runs sql with the values as @p0, @p1, …</summary>
    Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        ' Runs a statement and returns nothing, so only an exception tells the caller it failed.
        ' The values bind in order: the first to @p0, the next to @p1, and so on.
        SqlHelper.ExecuteNonQuery(Connection(), CommandType.Text, sql, Parameters(values))
    End Sub

    ''' <summary>
    ''' Works like Exec but returns the first column of the first row. Callers convert the result
    ''' with CInt, CDec or CDate, or compare it to an expected value.
    ''' </summary>
    Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Return SqlHelper.ExecuteScalar(Connection(), CommandType.Text, sql, Parameters(values))
    End Function

    Private Function Parameters(ByVal values() As Object) As SqlParameter()
        Dim parms(values.Length - 1) As SqlParameter
        For i As Integer = 0 To values.Length - 1
            ' Each SqlParameter infers its database type from the runtime type of the value, so
            ' callers pass strings, integers or decimals matching the column.
            parms(i) = New SqlParameter("@p" & i, values(i))
        Next
        Return parms
    End Function

    ''' <summary>
    ''' Fills every stock field the insert needs and uses one price for sel_price, sel_price2,
    ''' sel_price3 and shelf_price. The description is the code plus " item", and later assertions
    ''' such as "PMS1 item" depend on that.
    ''' </summary>
    Function NewStock(ByVal code As String, ByVal model As String, ByVal cat As String, ByVal price As String) As clsStockMaster
        Dim stock As New clsStockMaster With {.stk_code = code, .stk_desc = code & " item", .cat_code = cat, .model_code = model,
            .sel_price = price, .prmt_code = "0", .gp_price = "0", .active = "Y", .upd_by = "TESTER", .upd_dt = Now,
            .created_by = "TESTER", .created_dt = Now, .lty_per = 1.5D, .sel_price2 = price, .sel_price3 = price, .source = "M",
            .shelf_price = price}
        ' Asserts that the insert succeeded, so a broken setup fails the test here instead of in a
        ' later, unrelated assertion. The returned object stays usable for UpdateData calls.
        Assert.True(New clsStockMasterHandler().InsertData(stock))
        Return stock
    End Function

    ''' <summary>
    ''' Always creates the model as active with cross-selling "Y". The crossselling test reads that
    ''' "Y" back, and the pick-list tests turn active off by hand.
    ''' </summary>
    Function NewModel(ByVal code As String, ByVal desc As String, ByVal brand As String) As clsModelMaster
        Dim model As New clsModelMaster With {.model_code = code, .model_desc = desc, .model_cross_sel = "Y", .active = "Y",
            .upd_by = "TESTER", .upd_dt = Now, .created_by = "TESTER", .created_dt = Now, .brand_code = brand}
        Assert.True(New clsModelMasterHandler().InsertData(model))
        Return model
    End Function

    ''' <summary>
    ''' Tool rows are created with no allocations yet. total_qty is what the issue tests count
    ''' against; for example, PI1 gets 2 so that two issues succeed.
    ''' </summary>
    Function NewTool(ByVal code As String, ByVal type As String, ByVal qty As Integer) As clsEsdToolsMaster
        Dim tool As New clsEsdToolsMaster With {.esd_tool_no = code, .tool_type = type, .esd_tool_desc = code & " tool",
            .total_qty = qty, .created_by = "TESTER", .created_dt = Now, .upd_by = "TESTER", .upd_dt = Now}
        Assert.True(New clsEsdToolsMasterHandler().InsertData(tool))
        Return tool
    End Function

    ''' <summary>The rows of a table that a pick-list did not Delete().</summary>
    Function Kept(ByVal table As DataTable, ByVal column As String) As List(Of String)
        ' Skips rows whose RowState is Deleted, because reading a column of a deleted DataRow
        ' throws DeletedRowInaccessibleException. Every other row's column is converted with CStr,
        ' so a DBNull value would throw.
        Return (From r As DataRow In table.Rows Where r.RowState <> DataRowState.Deleted Select CStr(r(column))).ToList()
    End Function

End Module

''' <summary>
''' Category pick lists: all categories, a chosen quoted set, and the set permitted to a user type
''' through tbl_umt_usertype_category.
''' </summary>
Public Class ProductsCategoryPickListTests

    <Fact>
    Public Sub ListsCategoriesAndThePermittedOnes()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim categories As New clsCategoryMasterHandler
                        categories.InsertData("PK1", "Phones", "TESTER")
                        categories.InsertData("PK2", "Spares", "TESTER")
                        ' No handler fills this link table, so the row is inserted directly. It
                        ' permits category PK2 to user type PKTYPE, and PK1 is deliberately left
                        ' unlinked.
                        ProductsData.Exec("insert into tbl_umt_usertype_category (user_type, cat_code) values (@p0, @p1)", "PKTYPE", "PK2")
                        Dim handler As New clsGenCategoryHandler("")
                        ' The test expects cat_desc to come back as "code : description", not the
                        ' bare description, and picks the PK1 row out of the full list.
                        Assert.Equal("PK1 : Phones", handler.listData().Tables(0).Select("cat_code = 'PK1'")(0)("cat_desc"))
                        ' listDataByCategory takes a ready-quoted, comma-separated list such as
                        ' "'PK1','PK2'", which the caller must build.
                        Dim chosen As DataTable = handler.listDataByCategory("'PK1','PK2'").Tables(0)
                        ' Sorts by cat_code in the test itself, so the assertion holds whatever
                        ' order the handler returns.
                        Assert.Equal({"PK1 : Phones", "PK2 : Spares"}, (From r As DataRow In chosen.Rows Order By r("cat_code") Select CStr(r("cat_desc"))).ToArray())
                        ' Passes through Kept because the permitted list may contain rows marked
                        ' Deleted. The expectation is that only categories linked to PKTYPE
                        ' survive: PK2 stays and PK1 is dropped.
                        Dim permitted As List(Of String) = ProductsData.Kept(handler.listPermittedCategories("U1", "ROLE", "PKTYPE").Tables(0), "cat_code")
                        Assert.Contains("PK2", permitted)
                        Assert.DoesNotContain("PK1", permitted)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Brand pick lists. The test builds a brand-to-model-to-stock chain (PB1, then PBM1, then PBS1 in
''' category PBC) so that brand lookups by category have a path to follow.
''' </summary>
Public Class ProductsBrandPickListTests

    <Fact>
    Public Sub ListsBrandsAndThoseOfACategory()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Brands are inserted by SQL, with Zeta under code PB1 and Alpha under
                        ' PB2. Code order and name order are therefore opposite, which the sort
                        ' check below relies on.
                        ProductsData.Exec("insert into tbl_mst_brand (brand_code, brand_name, active) values (@p0, @p1, 'Y')", "PB1", "Zeta")
                        ProductsData.Exec("insert into tbl_mst_brand (brand_code, brand_name, active) values (@p0, @p1, 'Y')", "PB2", "Alpha")
                        Call New clsCategoryMasterHandler().InsertData("PBC", "Brand test", "TESTER")
                        ProductsData.NewModel("PBM1", "Zeta one", "PB1")
                        ProductsData.NewStock("PBS1", "PBM1", "PBC", "10")

                        ' Only PB1 has a model with stock, and the test expects the permitted list
                        ' to keep PB1 and drop PB2.
                        Dim permitted As List(Of String) = ProductsData.Kept(New clsMstBrand("", "PB1").listPermittedBrand("U1", "ROLE").Tables(0), "brand_code")
                        Assert.Contains("PB1", permitted)
                        Assert.DoesNotContain("PB2", permitted)
                        Dim brands As New clsMstBrand
                        Dim all As DataTable = brands.listBrand().Tables(0)
                        ' listBrand is expected to contain exactly one row with an empty
                        ' brand_code alongside the real brands.
                        Assert.Single(all.Select("brand_code = ''"))
                        ' Like categories, brand_desc is expected as "code : name", here "PB1 :
                        ' Zeta".
                        Assert.Equal("PB1 : Zeta", all.Select("brand_code = 'PB1'")(0)("brand_desc"))
                        Dim names As List(Of String) = ProductsData.Kept(brands.listBrandNew().Tables(0), "brand_name")
                        ' listBrandNew must sort by brand_name. Alpha (PB2) has to come before
                        ' Zeta (PB1) even though its code sorts after.
                        Assert.True(names.IndexOf("Alpha") < names.IndexOf("Zeta"))
                        Dim ofCategory As DataTable = brands.listBrandByCat("PBC").Tables(0)
                        ' The brand of category PBC is found only through stock PBS1 and its model
                        ' PBM1, so exactly one row, PB1, is expected.
                        Assert.Equal("PB1", Assert.Single(ofCategory.Rows)("brand_code"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' ESD tool master round trip. A tool is keyed by esd_tool_no together with tool_type, which is why
''' load and delete both pass the two fields.
''' </summary>
Public Class ProductsEsdToolMasterTests

    <Fact>
    Public Sub AddsChangesFindsAndDeletesTools()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsEsdToolsMasterHandler
                        Dim strap As clsEsdToolsMaster = ProductsData.NewTool("PE1", "E", 3)
                        ProductsData.NewTool("PE2", "S", 1)
                        strap.esd_tool_desc = "Wrist strap"
                        strap.model = "WS-2"
                        ' The update changes the description and model but leaves total_qty alone.
                        ' The load below expects the 3 given at creation.
                        Assert.True(handler.UpdateData(strap))

                        Dim loaded As New clsEsdToolsMaster With {.esd_tool_no = "PE1", .tool_type = "E"}
                        Assert.True(handler.LoadData(loaded))
                        Assert.Equal("Wrist strap", loaded.esd_tool_desc)
                        Assert.Equal("WS-2", loaded.model)
                        Assert.Equal(3, loaded.total_qty)
                        ' listData takes a clause that begins with "where", while SearchData below
                        ' takes one that begins with " where". Each handler method concatenates
                        ' its own clause shape.
                        Assert.Single(handler.listData("where esd_tool_no = 'PE2' and tool_type = 'S'").Tables(0).Rows)
                        Dim found As DataTable = handler.SearchData(" where esd_tool_no like 'PE%'").Tables(0)
                        ' Expects PE1 before PE2 exactly, so the order SearchData returns is part
                        ' of the contract here.
                        Assert.Equal({"PE1", "PE2"}, (From r As DataRow In found.Rows Select CStr(r("esd_tool_no"))).ToArray())

                        ' Deleting needs both key parts. Afterwards only PE1 matches the PE%
                        ' search.
                        Assert.True(handler.DeleteData(New clsEsdToolsMaster With {.esd_tool_no = "PE2", .tool_type = "S"}))
                        Assert.Single(handler.SearchData(" where esd_tool_no like 'PE%'").Tables(0).Rows)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Tool issue, return and damage flow across the trans handler and the master handler. The tool
''' codes are passed as comma-separated strings, and the results come back as comma-terminated
''' strings.
''' </summary>
Public Class ProductsEsdToolIssueTests

    <Fact>
    Public Sub IssuesReturnsAndListsTools()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.NewTool("PI1", "S", 2)
                        ProductsData.NewTool("PI2", "E", 1)
                        Dim trans As New clsEsdToolsTransHandler
                        ' A valid request echoes each code followed by a comma, repeats included.
                        ' PI1 has a quantity of 2, so asking for it twice passes.
                        Assert.Equal("PI1,PI1,", trans.ValidateEsdToolData("PI1,PI1", "S"))
                        ' The preview returns one row per distinct code, three reads give two
                        ' rows, and PI1 is expected first with avail_qty 2. Using disposes the
                        ' reader so its connection is released before the next call.
                        Using preview As SqlDataReader = trans.GetEsdToolIssueValidateData("PI1,PI2")
                            Assert.True(preview.Read())
                            Assert.Equal("PI1", preview("esd_tool_no"))
                            Assert.Equal(2, CInt(preview("avail_qty")))
                            Assert.True(preview.Read())
                            Assert.False(preview.Read())
                        End Using
                        ' Issuing echoes the same comma-terminated list on success. The two PI1
                        ' issues to TECH1 become two allocation rows.
                        Assert.Equal("PI1,PI1,", trans.ESDToolIssue("PI1,PI1", "S", "TECH1", "L1", "TESTER"))
                        Assert.Equal("PI2,", trans.ESDToolIssue("PI2", "E", "TECH1", "L1", "TESTER"))

                        Dim master As New clsEsdToolsMasterHandler
                        ' Named arguments leave listESDAlloc's other filters at their defaults.
                        ' The test expects one row per issued unit, so two for PI1.
                        Dim issued As DataTable = master.listESDAlloc(tool_type:="S", esd_tool_no:="PI1", issued_to:="TECH1").Tables(0)
                        Assert.Equal(2, issued.Rows.Count)
                        ' ESD_Tool_RetDam appends a condition that begins with " and " and uses
                        ' the alias ESDI, so the caller must use that alias.
                        Assert.Equal(2, master.ESD_Tool_RetDam(" and ESDI.esd_tool_no = 'PI1'").Tables(0).Rows.Count)

                        ' The comma lists run in parallel by position: PI1, S, "cracked", "Y"
                        ' belong together, and PI2, E, "kept", "N" belong together. "D" applies to
                        ' the whole call.
                        trans.UpdateRetDam("cracked,kept", "PI1,PI2", "S,E", "Y,N", "D", "TESTER")
                        ' Exactly one PI1 allocation should now carry ret_dam_flag D with the
                        ' remark "cracked". The other stays allocated.
                        Dim damaged As DataRow = Assert.Single(master.listESDAlloc(ret_dam_flag:="D", esd_tool_no:="PI1").Tables(0).Rows)
                        Assert.Equal("cracked", damaged("remarks"))
                        Dim tool As DataRow = master.SearchData(" where esd_tool_no = 'PI1'").Tables(0).Rows(0)
                        ' The master's counters move with the damage: alloc_qty falls from 2 to 1
                        ' and damaged_qty rises to 1.
                        Assert.Equal(1, CInt(tool("alloc_qty")))
                        Assert.Equal(1, CInt(tool("damaged_qty")))
                        ' Out of PI1's 2 units, 1 is allocated and 1 damaged, so none is free. The
                        ' same validation that passed earlier now reports "PI1*qty,".
                        Assert.Equal("PI1*qty,", trans.ValidateEsdToolData("PI1", "S"))
                        ' PI2 was sent with flag "N", and its allocation is still expected in the
                        ' return/damage list.
                        Assert.Single(master.ESD_Tool_RetDam(" and ESDI.esd_tool_no = 'PI2'").Tables(0).Rows)
                    End Sub)
    End Sub

    ''' <summary>
    ''' Validation and issue failures. Each rejected code is reported as code*reason with a trailing
    ''' comma.
    ''' </summary>
    <Fact>
    Public Sub RefusesUnknownHeldAndShortTools()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.NewTool("PV1", "E", 1)
                        ProductsData.NewTool("PV2", "S", 1)
                        Dim trans As New clsEsdToolsTransHandler
                        ' Uses up PV1's single unit, so a later request for it is refused.
                        trans.ESDToolIssue("PV1", "E", "TECH1", "L1", "TESTER")
                        ' PV9 does not exist and gives "*no". PV1, already issued, gives "*error".
                        ' The results keep the order of the request.
                        Assert.Equal("PV9*no,PV1*error,", trans.ValidateEsdToolData("PV9,PV1", "E"))
                        ' PV2 has 1 unit, but two are asked for. Both entries report "*qty", and
                        ' the assertion below shows nothing is issued, not even the first unit.
                        Assert.Equal("PV2*qty,PV2*qty,", trans.ESDToolIssue("PV2,PV2", "S", "TECH2", "L1", "TESTER"))
                        Assert.Empty(New clsEsdToolsMasterHandler().listESDAlloc(esd_tool_no:="PV2").Tables(0).Rows)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Model master round trip. The model is linked to a promotion and a stock code, and the test
''' checks that loads and searches join in their descriptions.
''' </summary>
Public Class ProductsModelMasterTests

    <Fact>
    Public Sub AddsChangesLoadsListsAndDeletesModels()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Call New clsPromotionMasterHandler().InsertData(New clsPromotionMaster With {.prmt_desc = "PM promotion",
                            .valid_from_dt = Today, .valid_to_dt = Today, .upd_by = "TESTER", .upd_dt = Now, .active = "Y", .created_by = "TESTER"})
                        ' The promotion insert does not hand back its code, so the code is read by
                        ' its unique description. CInt fails if no row matches.
                        Dim promotion As Integer = CInt(ProductsData.Scalar("select prmt_code from tbl_mst_promotion where prmt_desc = 'PM promotion'"))
                        Dim handler As New clsModelMasterHandler
                        Dim model As clsModelMaster = ProductsData.NewModel("PM1", "Model one", "PMB")
                        ProductsData.NewModel("PM2", "Model two", "PMB")
                        ProductsData.NewStock("PMS1", "PM1", "PMC", "20")
                        model.model_desc = "Model one plus"
                        model.prmt_code = promotion
                        model.stk_code1 = "PMS1"
                        ' The update stores prmt_code and stk_code1. LoadData and SearchData then
                        ' resolve them to "PM promotion" and "PMS1 item".
                        Assert.True(handler.UpdateData(model))

                        Dim loaded As New clsModelMaster With {.model_code = "PM1"}
                        Assert.True(handler.LoadData(loaded))
                        Assert.Equal("Model one plus", loaded.model_desc)
                        Assert.Equal("PM promotion", loaded.prmt_desc)
                        Assert.Equal("PMS1 item", loaded.stk_desc1)
                        ' model_code_in carries a ready-quoted list, like the category lookup, and
                        ' both models are expected.
                        Assert.Equal(2, handler.listModelData(New clsModelMaster With {.model_code_in = "'PM1','PM2'"}).Tables(0).Rows.Count)
                        Assert.Equal("PM promotion", handler.SearchData(" where m.model_code = 'PM1'").Tables(0).Rows(0)("prmt_desc"))
                        ' ListDatawithStockDesc is read as a SqlDataReader. Using closes it before
                        ' the delete calls run.
                        Using withStock As SqlDataReader = handler.ListDatawithStockDesc("PM1")
                            Assert.True(withStock.Read())
                            Assert.Equal("PMS1 item", withStock("stk_desc1"))
                        End Using

                        ' DeleteData returns a status string. PM1, still named by stock PMS1,
                        ' gives "547". PM2, with no stock, gives "0" and is removed, as
                        ' ModelCodeCheck then shows with counts of 0 and 1.
                        Assert.Equal("547", handler.DeleteData(model))
                        Assert.Equal("0", handler.DeleteData(New clsModelMaster With {.model_code = "PM2"}))
                        Assert.Equal(0, handler.ModelCodeCheck("PM2"))
                        Assert.Equal(1, handler.ModelCodeCheck("PM1"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Pick lists of models by brand and category, and filtering of inactive models.
    ''' </summary>
    <Fact>
    Public Sub PickListsShowActiveModelsOfABrand()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.NewModel("PL1", "Pick one", "PLB")
                        Dim retired As clsModelMaster = ProductsData.NewModel("PL2", "Pick two", "PLB")
                        retired.active = "N"
                        Dim handler As New clsModelMasterHandler
                        ' The result is not asserted. The point is to store active = "N" for PL2.
                        handler.UpdateData(retired)
                        ProductsData.NewStock("PLS1", "PL1", "02", "5")
                        ' GetModelByBrand returns both models, retired one included, so it does
                        ' not filter on active.
                        Assert.Equal(2, handler.GetModelByBrand("PLB").Tables(0).Rows.Count)
                        ' Only PL1 has stock in category "02", so the brand-and-category list
                        ' holds just PL1.
                        Assert.Equal("PL1", Assert.Single(handler.GetModelByBrandCat("PLB", "02").Tables(0).Rows)("model_code"))
                        ' The active lists drop PL2, leaving one of the two codes. listDataCombo
                        ' below behaves the same way.
                        Assert.Single(handler.listDataActiveModel().Tables(0).Select("model_code in ('PL1','PL2')"))
                        Assert.Single(handler.listDataCombo().Tables(0).Select("model_code in ('PL1','PL2')"))
                        ' In the spares list, model_desc is expected to hold the code "PL1"
                        ' itself, not the description "Pick one".
                        Assert.Equal("PL1", handler.listDataActiveModelSpares().Tables(0).Select("model_code = 'PL1'")(0)("model_desc"))
                        Assert.Equal(1, handler.StockCodeCheck("PLS1"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' The user-type model restrictions come back in two shapes: a plain list for display and a
    ''' quoted list for SQL.
    ''' </summary>
    <Fact>
    Public Sub QuotesTheModelsOfAUserType()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.Exec("insert into tbl_umt_usertype_model (user_type, model_code) values (@p0, @p1)", "PQTYPE", "PQ1")
                        ProductsData.Exec("insert into tbl_umt_usertype_model (user_type, model_code) values (@p0, @p1)", "PQTYPE", "PQ2")
                        Dim handler As New clsModelMasterHandler
                        ' The plain form is "PQ1,PQ2" with no trailing comma, and the quoted form
                        ' is "'PQ1','PQ2'", ready for an IN (...) clause. Both are expected in
                        ' code order.
                        Assert.Equal("PQ1,PQ2", handler.getModelConstraints("PQTYPE"))
                        Assert.Equal("'PQ1','PQ2'", handler.getModelConstraintsCond("PQTYPE"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Stock master round trip, with permission search and deletion guarded by stock on hand.
''' </summary>
Public Class ProductsStockMasterTests

    <Fact>
    Public Sub AddsChangesLoadsSearchesAndDeletesStock()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Call New clsCategoryMasterHandler().InsertData("PSC", "Stock test", "TESTER")
                        ' Permits category PSC to user type PSTYPE, so the permission-aware
                        ' SearchData below can see both PS1 and PS2.
                        ProductsData.Exec("insert into tbl_umt_usertype_category (user_type, cat_code) values (@p0, @p1)", "PSTYPE", "PSC")
                        ProductsData.NewModel("PSM1", "Stock model", "PSB")
                        Dim handler As New clsStockMasterHandler
                        Dim stock As clsStockMaster = ProductsData.NewStock("PS1", "PSM1", "PSC", "100")
                        ProductsData.NewStock("PS2", "PSM1", "PSC", "50")
                        stock.stk_desc = "Phone PS1"
                        stock.sel_price = "120"
                        stock.sel_price2 = "110"
                        Assert.True(handler.UpdateData(stock))

                        ' LoadData is keyed here by code, category and active together. The loaded
                        ' object is expected to gain cat_desc from the category master.
                        Dim loaded As New clsStockMaster With {.stk_code = "PS1", .cat_code = "PSC", .active = "Y"}
                        Assert.True(handler.LoadData(loaded))
                        Assert.Equal("Phone PS1", loaded.stk_desc)
                        Assert.Equal("Stock test", loaded.cat_desc)
                        Assert.Equal(120D, CDec(loaded.sel_price))
                        ' ws_price is expected to carry the 110 written through sel_price2, so the
                        ' two are one stored value under different names.
                        Assert.Equal(110D, CDec(loaded.ws_price))
                        ' The arguments are user, role, an extra condition beginning with " and "
                        ' that uses the STK alias, and the user type.
                        Assert.Equal(2, handler.SearchData("U1", "ROLE", " and STK.model_code = 'PSM1'", "PSTYPE").Tables(0).Rows.Count)
                        Assert.Equal("PSM1", handler.listModelCode("PS2"))

                        Dim sold As New clsStockMaster With {.stk_code = "PS2"}
                        ' A stock-on-hand row for PS2 makes its delete return "547", while PS1,
                        ' with none, deletes and returns "0". CheckExists and listDataNumber then
                        ' count 0 and 1.
                        ProductsData.Exec("insert into tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty) values ('L1', 'PS2', 'SL', 1)")
                        Assert.Equal("547", handler.DeleteData(sold))
                        Assert.Equal("0", handler.DeleteData(stock))
                        Assert.Equal(0, handler.CheckExists("PS1"))
                        Assert.Equal(1, handler.listDataNumber("PS2"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Stock created through the dollar-price path, with the extra show and wholesale price tiers.
    ''' </summary>
    <Fact>
    Public Sub KeepsDollarPricesOfNewItems()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsStockMasterHandler
                        Dim stock As New clsStockMaster With {.stk_code = "PD1", .stk_desc = "Dollar item", .cat_code = "00", .model_code = "PDM",
                            .sel_price = "30", .prmt_code = "0", .gp_price = "0", .active = "Y", .upd_by = "TESTER", .upd_dt = Now,
                            .created_by = "TESTER", .created_dt = Now, .lty_per = 1, .sel_price2 = "25", .sel_price3 = "20", .source = "M",
                            .shelf_price = "31", .shw_price2 = "29", .shw_price3 = "28", .ws_price2 = "24", .ws_price3 = "23"}
                        ' Inserting with a second argument of 1 is expected to mark the item as
                        ' priced in dollars, as StkInDollar confirms.
                        Assert.True(handler.InsertDataNew(stock, 1))
                        Assert.True(handler.StkInDollar("PD1"))
                        stock.shw_price2 = "27"
                        Assert.True(handler.UpdateDataNew(stock, 1))
                        ' The changed shw_price2 of 27 is read back from the dollar price data,
                        ' with True selecting lookup by stock code.
                        Assert.Equal(27D, CDec(handler.GetUpdateablePricesDataDollars("PD1", True).Tables(0).Rows(0)("shw_price2")))
                        ' UpdateOldModel's second argument lands in saving, read back as 5 through
                        ' the local-price query.
                        handler.UpdateOldModel("PD1", 5)
                        Assert.Equal(5D, CDec(handler.GetUpdateablePricesDataNew("PD1", True).Tables(0).Rows(0)("saving")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Price updates by model and by single stock, then conversion from dollar prices into local ones.
''' </summary>
Public Class ProductsStockPriceTests

    <Fact>
    Public Sub SetsPricesOfAModelAndInDollars()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.NewStock("PP1", "PPM", "00", "10")
                        ProductsData.NewStock("PP2", "PPM", "00", "10")
                        Dim handler As New clsStockMasterHandler
                        ' An empty stk_code means every stock of model PPM is updated, hence the
                        ' count of 2 changed rows.
                        Dim prices As New clsStockMaster With {.model_code = "PPM", .stk_code = "", .sel_price = "40", .sel_price2 = "35",
                            .sel_price3 = "30", .saving = "2", .shelf_price = "41"}
                        Assert.Equal(2, handler.UpdatePricesData(prices))
                        ' False selects lookup by model code, so both PP1 and PP2 come back priced
                        ' at 40, and ws_price mirrors sel_price2 at 35.
                        Dim byModel As DataTable = handler.GetUpdateablePricesDataNew("PPM", False).Tables(0)
                        Assert.Equal({40D, 40D}, (From r As DataRow In byModel.Rows Select CDec(r("sel_price"))).ToArray())
                        Assert.Equal(35D, CDec(byModel.Rows(0)("ws_price")))

                        prices = New clsStockMaster With {.model_code = "PPM", .stk_code = "PP1", .sel_price = "50", .ws_price = "45",
                            .agent_price = "40", .saving = "0", .shelf_price = "51", .shw_price2 = "49", .shw_price3 = "48", .ws_price2 = "44", .ws_price3 = "43"}
                        ' A non-empty stk_code narrows the update to PP1 alone, and one row
                        ' changes.
                        Assert.Equal(1, handler.UpdatePricesDataNew(prices))
                        Assert.Equal(48D, CDec(handler.GetUpdateablePricesDataNew("PP1", True).Tables(0).Rows(0)("shw_price3")))

                        ' The three rates are used in order for selling, wholesale and agent
                        ' prices. The test expects this call itself to report 0.
                        Assert.Equal(0, handler.UpdateDollarValue("0.3", "0.25", "0.2"))
                        prices.sel_price = "100"
                        prices.ws_price = "80"
                        prices.agent_price = "60"
                        ' Dollar prices of 100, 80 and 60 are stored as given. The local row below
                        ' is expected at 100×0.3=30, 80×0.25=20 and 60×0.2=12.
                        Assert.Equal(1, handler.UpdatePricesDataDollars(prices, "Y"))
                        Assert.Equal(100D, CDec(handler.GetUpdateablePricesDataDollars("PP1", True).Tables(0).Rows(0)("sel_price")))
                        Dim local As DataRow = handler.GetUpdateablePricesDataNew("PP1", True).Tables(0).Rows(0)
                        Assert.Equal(30D, CDec(local("sel_price")))
                        Assert.Equal(20D, CDec(local("ws_price")))
                        Assert.Equal(12D, CDec(local("agent_price")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' The price list joins stock to brand through the model and adds the quantity held at one
''' location.
''' </summary>
Public Class ProductsPriceListTests

    <Fact>
    Public Sub ListsPricesOfABrandWithStockOnHand()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.NewModel("PLM1", "List one", "PLR")
                        ProductsData.NewModel("PLM2", "List two", "PLX")
                        ProductsData.NewStock("PLT1", "PLM1", "PLK", "70")
                        ProductsData.NewStock("PLT2", "PLM1", "PLK", "80")
                        ProductsData.NewStock("PLT3", "PLM2", "PLK", "90")
                        ProductsData.Exec("insert into tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty) values ('PLL', 'PLT2', 'SL', 4)")
                        Dim handler As New clsStockMasterHandler
                        ' With category PLK and brand PLR, only PLM1's stock, PLT1 and PLT2,
                        ' qualifies. PLT3 belongs to brand PLX. The empty strings leave those
                        ' filters unset.
                        Dim list As DataTable = handler.GetPricsList("PLK", "PLR", "", "PLL", True, "").Tables(0)
                        Assert.Equal({"PLT1", "PLT2"}, (From r As DataRow In list.Rows Select CStr(r("stk_code"))).ToArray())
                        ' The second row, PLT2, is expected to show the 4 units inserted at
                        ' location PLL.
                        Assert.Equal(4, CInt(list.Rows(1)("qty")))
                        Assert.Equal("Y", list.Rows(0)("specs"))
                        Dim spares As DataTable = handler.GetPricsListForSpares("PLK", "", "PLM2", "PLL", False).Tables(0)
                        ' The spares list filtered by model PLM2 returns only PLT3, at its created
                        ' price of 90.
                        Assert.Equal(90D, CDec(Assert.Single(spares.Rows)("sel_price")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Labour charge scaled by a level, and the software charge, taken from tbl_ser_model_charge.
''' </summary>
Public Class ProductsRepairChargeTests

    <Fact>
    Public Sub GivesLabourAtTheLevelAndSoftwareCharge()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.Exec("insert into tbl_ser_model_charge (model_code, labour_charge, software_charge) values ('PRM', 12, 4.5)")
                        Dim handler As New clsStockMasterHandler
                        ' A labour charge of 12 at level "75" is expected as 9, which is 12 × 75 /
                        ' 100. A model with no charge row gives 0.
                        Assert.Equal(9, CInt(handler.GetLabourCharge("PRM", "75").Value))
                        Assert.Equal(4.5D, CDec(handler.GetSoftwareCharge("PRM").Value))
                        Assert.Equal(0, CInt(handler.GetLabourCharge("PRX", "75").Value))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Stock pick lists by model, by category, and by permission of a user type.
''' </summary>
Public Class ProductsStockPickListTests

    <Fact>
    Public Sub ListsStockOfAModelCategoryAndUserType()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.Exec("insert into tbl_umt_usertype_category (user_type, cat_code) values (@p0, @p1)", "PTTYPE", "02")
                        ProductsData.NewStock("PTS1", "PTM", "02", "3")
                        Dim service As clsStockMaster = ProductsData.NewStock("PTS2", "PTM", "02", "3")
                        service.stk_desc = "Board SRV"
                        Dim handler As New clsStockMasterHandler
                        ' The result is not asserted. The call stores the description "Board SRV"
                        ' for PTS2.
                        handler.UpdateData(service)
                        Assert.Equal(2, handler.listStockByModel("PTM").Tables(0).Rows.Count)
                        ' PTS1 and PTS2 differ only in description, and the category list is
                        ' expected to include PTS2 ("Board SRV") but not PTS1.
                        Assert.Single(handler.listStockByCategory("02").Tables(0).Select("stk_code = 'PTS2'"))
                        Assert.Empty(handler.listStockByCategory("02").Tables(0).Select("stk_code = 'PTS1'"))
                        ' The first column carries the stock code, and both stocks of PTM are
                        ' expected in code order for PTTYPE.
                        Assert.Equal({"PTS1", "PTS2"}, (From r As DataRow In handler.listStocks("U1", "ROLE", "PTM", "PTTYPE").Tables(0).Rows Select CStr(r(0))).ToArray())
                        Using reader As SqlDataReader = handler.listStockCode()
                            Dim codes As New List(Of String)
                            While reader.Read()
                                codes.Add(reader("stk_code"))
                            End While
                            Assert.Contains("PTS1", codes)
                        End Using
                    End Sub)
    End Sub

End Class

Public Class ProductsSerialLocationTests

    <Fact>
    Public Sub FindsTheLocationOfASerial()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.Exec("insert into tbl_gen_warranty (mobile_slno, loc_code, mobile_type) values ('PSL0001', 'PLOC', 'SL')")
                        Dim handler As New clsStockMasterHandler
                        ' A known serial returns its loc_code. An unknown one returns the string
                        ' "-1", not Nothing.
                        Assert.Equal("PLOC", handler.GetLocationBySL("PSL0001"))
                        Assert.Equal("-1", handler.GetLocationBySL("PSL0002"))
                    End Sub)
    End Sub

End Class

Public Class ProductsMailTests

    <Fact>
    Public Sub RecordsTheMessage()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' The mail is not checked as delivered. The handler returns 1, and the
                        ' body is expected to be stored in tbl_sql_notify under the subject.
                        Assert.Equal(1, New clsStockMasterHandler().SendMail("shop@127.0.0.1", "boss@127.0.0.1", "Price change PX", "New prices"))
                        Assert.Equal("New prices", ProductsData.Scalar("select body from tbl_sql_notify where subject = 'Price change PX'"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Stock code lookups by category, code and model description, plus the warranty-with-change flag.
''' </summary>
Public Class ProductsStockCodeSearchTests

    <Fact>
    Public Sub SearchesStockByCodeDescriptionAndModel()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.NewModel("PCM1", "Search model", "PCB")
                        ProductsData.NewStock("PCS1", "PCM1", "02", "1")
                        ProductsData.NewStock("PCS2", "PCM1", "02", "1")
                        Dim search As New clsGenStockCodeHandler
                        ' Category "02", code prefix "PCS" and model text "Search mod" match both
                        ' stocks, and each row carries the model's description.
                        Dim found As DataTable = search.listData("02", "", "PCS", "Search mod").Tables(0)
                        Assert.Equal(2, found.Rows.Count)
                        Assert.Equal("Search model", found.Rows(0)("model_desc"))
                        ' The exact code PCS2 narrows the result to one row.
                        Assert.Single(search.listData("0", "PCS2", "", "").Tables(0).Rows)
                        Assert.Equal(2, New clsGenStockCodeHandler1().listData("1", "", "", "PCM").Tables(0).Rows.Count)

                        ' Sets warranty_with_change to "Y" on PCS2 only. Untouched stock is
                        ' expected to read back as an empty string, not null.
                        Call New clsStockMasterHandler().UpdateWarrantyWithChange("PCS2", "Y", "TESTER")
                        Dim changes As DataTable = search.GetStocksWithChange().Tables(0)
                        Assert.Equal("Y", changes.Select("stk_code = 'PCS2'")(0)("warranty_with_change"))
                        Assert.Equal("", changes.Select("stk_code = 'PCS1'")(0)("warranty_with_change"))
                    End Sub)
    End Sub

End Class

Public Class ProductsCrossSellingTests

    <Fact>
    Public Sub ReadsTheModelsCrossSellingFlag()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.NewModel("PXM1", "Cross model", "PXB")
                        ' NewModel created PXM1 with model_cross_sel "Y", and that is what the
                        ' reader must return.
                        Using reader As SqlDataReader = New clsGenCrossSellingInfoHandler().ListData("PXM1")
                            Assert.True(reader.Read())
                            Assert.Equal("Y", reader("model_cross_sel"))
                        End Using
                    End Sub)
    End Sub

End Class

''' <summary>
''' Stock on hand: lookup, date-ranged listing, and the full-stock and saving updates.
''' </summary>
Public Class ProductsStockOnHandTests

    <Fact>
    Public Sub LooksUpListsAndSetsFullStock()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.NewStock("PH1", "PHM", "00", "1")
                        ProductsData.NewStock("PH2", "PHM", "00", "1")
                        ProductsData.Exec("insert into tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty, upd_dt) values ('PHL', 'PH1', 'SL', 7, getdate())")
                        ProductsData.Exec("insert into tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty, upd_dt) values ('PHL', 'PH2', 'SL', 2, getdate())")
                        Dim handler As New clsStockOnHandMasterHandler
                        ' The keys are given in lower case against rows stored in upper case. The
                        ' load is expected to match anyway, so the comparison must not be
                        ' case-sensitive.
                        Dim onHand As New clsStockOnHandMaster With {.loc_code = "phl", .stk_code = "ph1", .mobile_type = "sl"}
                        Assert.True(handler.LoadData(onHand))
                        Assert.Equal(7, onHand.qty)
                        ' The date range is passed as dd/MM/yyyy text. Both rows, stamped with
                        ' getdate(), fall within today to today.
                        Dim today As String = Date.Today.ToString("dd/MM/yyyy")
                        Assert.Equal(2, handler.ListData(New clsStockOnHandMaster With {.loc_code = "PHL", .stk_code = "", .mobile_type = ""}, today, today).Tables(0).Rows.Count)

                        ' With "N", the third argument is a stock code and one row gets
                        ' qtyFullStock 9. With "Y", it is a model code, and both stocks of PHM get
                        ' qtyFullModel 5.
                        Assert.Equal(1, handler.updateFullStock("9", "PHL", "PH1", "N", "TESTER"))
                        Assert.Equal(2, handler.updateFullStock("5", "PHL", "PHM", "Y", "TESTER"))
                        Assert.Equal(9, CInt(ProductsData.Scalar("select qtyFullStock from tbl_gen_stock_on_hand where stk_code = 'PH1'")))
                        Assert.Equal(5, CInt(ProductsData.Scalar("select qtyFullModel from tbl_gen_stock_on_hand where stk_code = 'PH2'")))
                        Assert.Equal(1, handler.updateStockSaving("PH2", "3"))
                        Assert.Equal(3D, CDec(ProductsData.Scalar("select saving from tbl_mst_stock where stk_code = 'PH2'")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub AddsAPurchaseInvoiceHeader()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Given "AUB-2014-0007" and "25/03/2014", the header is expected under
                        ' aub_no '920140007' with the date read day-first as 25 March 2014.
                        Assert.Equal(1, New clsStockOnHandMasterHandler().UpdateMyTable("AUB-2014-0007", "25/03/2014"))
                        Assert.Equal(#3/25/2014#, CDate(ProductsData.Scalar("select aub_date from tbl_pur_invoice_hdr where aub_no = '920140007'")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Tools are either serialised, with a detail row per serial number, or counted, with allocation
''' rows. Each InsertData and UpdateData call passes Nothing for the kind not in use.
''' </summary>
Public Class ProductsToolsMasterTests

    <Fact>
    Public Sub AddsAndChangesSerialisedAndAllocatedTools()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsToolsMasterHandler
                        Dim meter As New clsToolsMaster With {.equip_no = "PTE1", .equip_desc = "Meter", .slno_avail = "Y", .stk_total = 1, .upd_by = "TESTER"}
                        Dim serial As New clsToolEquipDet With {.equip_slno = "SN1", .equip_model_no = "M1", .equip_brand = "B", .loc_code = "L1",
                            .last_calib_dt = "01/02/2014", .calib_due_dt = "01/02/2015", .certf = "Y", .tool_user = "TECH1", .remarks = "", .active = "Y"}
                        ' slno_avail "Y" goes with a clsToolEquipDet. The calibration dates are
                        ' day-first strings, so "01/02/2015" is read back as 1 February 2015.
                        Assert.True(handler.InsertData(meter, serial, Nothing))
                        serial.tool_user = "TECH2"
                        Assert.True(handler.UpdateData(meter, serial, Nothing))
                        Dim det As DataRow = Assert.Single(handler.listDetData("PTE1").Tables(0).Rows)
                        Assert.Equal("TECH2", det("tool_user"))
                        Assert.Equal(#2/1/2015#, det("calib_due_dt"))

                        Dim kit As New clsToolsMaster With {.equip_no = "PTE2", .equip_desc = "Screwdrivers", .slno_avail = "N", .stk_total = 5, .upd_by = "TESTER"}
                        Dim alloc As New clsToolEquipAlloc With {.equip_model_no = "K", .loc_code = "L1", .tool_user = "TECH1", .stk_alloc = "Y", .active = "Y"}
                        Assert.True(handler.InsertData(kit, Nothing, alloc))
                        alloc.tool_user = "TECH3"
                        ' Without line_no, the update adds a second allocation row instead of
                        ' changing the first, hence the count of 2.
                        Assert.True(handler.UpdateData(kit, Nothing, alloc))
                        Assert.Equal(2, handler.listAllocData("PTE2").Tables(0).Rows.Count)
                        ' Setting line_no from an existing row makes the next update change that
                        ' row in place, and one row then shows TECH4.
                        alloc.line_no = CStr(handler.listAllocData("PTE2").Tables(0).Rows(0)("line_no"))
                        alloc.tool_user = "TECH4"
                        kit.equip_desc = "Screwdriver set"
                        Assert.True(handler.UpdateData(kit, Nothing, alloc))
                        Assert.Single(handler.listAllocData("PTE2").Tables(0).Select("tool_user = 'TECH4'"))

                        Dim loaded As New clsToolsMaster With {.equip_no = "PTE2"}
                        Assert.True(handler.LoadData(loaded))
                        Assert.Equal("Screwdriver set", loaded.equip_desc)
                        Assert.Equal(1, handler.CheckExists("PTE1"))
                        Assert.Equal(2, handler.listData(" where equip_no like 'PTE%'").Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Circuit references can be uploaded, backed up and restored, so a bad upload can be undone.
''' </summary>
Public Class ProductsCctRefTests

    <Fact>
    Public Sub UploadsBacksUpAndRestoresReferences()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsCctRefHandler
                        Assert.True(handler.InsertData(New clsCctRef With {.model_code = "PCR", .cct_ref = "R100", .stk_code = "S1", .cct_desc = "Antenna", .created_by = "TESTER"}))
                        Assert.True(handler.InsertData(New clsCctRef With {.model_code = "PCR", .cct_ref = "R200", .stk_code = "S2", .cct_desc = "Charger", .created_by = "TESTER"}))
                        ' DeletePreviousData empties tbl_ser_cct_ref. RestorePreviousDate later
                        ' brings back R100 and R200 and removes R300, so the earlier rows must be
                        ' kept somewhere in between.
                        Assert.True(handler.DeletePreviousData())
                        Assert.Equal(0, CInt(ProductsData.Scalar("select count(*) from tbl_ser_cct_ref")))
                        ' An insert with no stk_code. Its result is not asserted because only its
                        ' removal by the restore is checked.
                        handler.InsertData(New clsCctRef With {.model_code = "PCR", .cct_ref = "R300", .cct_desc = "Bad upload", .created_by = "TESTER"})
                        Assert.True(handler.RestorePreviousDate())
                        Dim refs As DataTable = New clsModelMasterHandler().get_cct_model()
                        Assert.Single(refs.Select("model_code = 'PCR'"))
                        Assert.Equal(2, CInt(ProductsData.Scalar("select count(*) from tbl_ser_cct_ref where model_code = 'PCR' and cct_ref in ('R100', 'R200')")))
                        Assert.Equal(0, CInt(ProductsData.Scalar("select count(*) from tbl_ser_cct_ref where cct_ref = 'R300'")))
                    End Sub)
    End Sub

    ''' <summary>
    ''' No database is prepared, because the test only checks the file that writeErrorFile writes.
    ''' </summary>
    <Fact>
    Public Sub WritesTheRowThatFailedToTheErrorFile()
        Harness.Run(Sub()
                        Dim upload As New DataSet
                        upload.Tables.Add().Columns.AddRange(New DataColumn() {New DataColumn("cct_ref"), New DataColumn("model_code"), New DataColumn("cct_desc"),
                            New DataColumn("stk_code"), New DataColumn("repair_module"), New DataColumn("ser_code"), New DataColumn("created_dt", GetType(Date))})
                        upload.Tables(0).Rows.Add("R1", "M1", "Good", "S1", "RM", "SC", #3/7/2014#)
                        ' model_code is DBNull, and the expected line shows an empty field in its
                        ' place.
                        upload.Tables(0).Rows.Add("R2", DBNull.Value, "Bad", "S2", "RM", "SC", #3/8/2014#)
                        ' Index 1 picks the second row, R2, as the failed one.
                        Call New clsCctRefHandler().writeErrorFile(upload, 1)
                        ' The file name is appended directly to CCTFilePath, so that setting must
                        ' end with a path separator.
                        Dim lines As String() = File.ReadAllLines(ConfigurationManager.AppSettings("CCTFilePath") & "CCTUploadError.csv")
                        ' The line must end with the row's fields in column order, the date
                        ' formatted by the current culture's ToString. Something comes before the
                        ' comma before R2.
                        Assert.EndsWith(",R2,,Bad,S2,RM,SC," & #3/8/2014#.ToString(), lines(lines.Length - 1))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Stock import from tbl_fcc_stock_import. The caller must pass the count of waiting rows it was
''' shown, and the import proceeds only if that count still matches.
''' </summary>
Public Class ProductsStockImportTests

    <Fact>
    Public Sub ImportsNewStockCodesAndRecordsTheUpload()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.Exec("insert into tbl_fcc_stock_import (stk_code, data_read, stk_desc, cat_code, model_code, sel_price) values ('PFI1', 'N', 'Imported one', '00', 'PFM', 15)")
                        ProductsData.Exec("insert into tbl_fcc_stock_import (stk_code, data_read, stk_desc, cat_code, model_code, sel_price) values ('PFI2', 'N', 'Imported two', '00', 'PFM', 16)")
                        Dim handler As New clsstockImportHandler
                        Dim waiting As Integer
                        ' The first column of listData is the count of rows still unread, read as
                        ' Int32.
                        Using reader As SqlDataReader = handler.listData()
                            reader.Read()
                            waiting = reader.GetInt32(0)
                        End Using
                        ' A matching count gives "SUCCESS" and creates both PFM stock codes.
                        ' listData2008 then counts 0 unread rows.
                        Assert.Equal("SUCCESS", handler.InsertData("TESTER", waiting))
                        Assert.Equal(2, New clsStockMasterHandler().GetUpdateablePricesDataNew("PFM", False).Tables(0).Rows.Count)
                        Using reader As SqlDataReader = handler.listData2008()
                            reader.Read()
                            Assert.Equal(0, reader.GetInt32(0))
                        End Using
                        ' Records the upload as type "STK" by TESTER2 with 2 rows, and
                        ' fetchUploadData must list that user.
                        Assert.True(handler.UpdateDataStkImp("STK", "TESTER2", 2))
                        Using reader As SqlDataReader = handler.fetchUploadData()
                            Dim users As New List(Of String)
                            While reader.Read()
                                users.Add(reader("imp_user_code").ToString())
                            End While
                            Assert.Contains("TESTER2", users)
                        End Using
                    End Sub)
    End Sub

    <Fact>
    Public Sub AddsNothingWhenTheCountShownIsStale()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.Exec("insert into tbl_fcc_stock_import (stk_code, data_read, stk_desc, cat_code, model_code, sel_price) values ('PFS1', 'N', 'Stale', '00', 'PFS', 1)")
                        ' A count of 99 against one waiting row gives "MISMATCH", and PFS1 is not
                        ' created.
                        Assert.Equal("MISMATCH", New clsstockImportHandler().InsertData2008("TESTER", 99))
                        Assert.Equal(0, New clsStockMasterHandler().CheckExists("PFS1"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Promotion round trip. Validity dates decide which promotions count as today's and which appear
''' in the active combo.
''' </summary>
Public Class ProductsPromotionTests

    <Fact>
    Public Sub AddsChangesLoadsListsAndDeletesPromotions()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsPromotionMasterHandler
                        Dim promotion As New clsPromotionMaster With {.prmt_desc = "PR running", .valid_from_dt = Today.AddDays(-1), .valid_to_dt = Today.AddDays(1),
                            .upd_by = "TESTER", .upd_dt = Now, .active = "Y", .created_by = "TESTER"}
                        Assert.True(handler.InsertData(promotion))
                        Assert.True(handler.InsertData(New clsPromotionMaster With {.prmt_desc = "PR over", .valid_from_dt = #1/1/2014#, .valid_to_dt = #1/31/2014#,
                            .upd_by = "TESTER", .upd_dt = Now, .active = "Y", .created_by = "TESTER"}))
                        ' Both promotions match. The next step takes the first row's code as the
                        ' running one, so this relies on the order listDatawithsearch returns.
                        Dim found As DataTable = handler.listDatawithsearch(" where prmt_desc like 'PR %'").Tables(0)
                        Assert.Equal(2, found.Rows.Count)
                        promotion.prmt_code = CInt(found.Rows(0)("prmt_code"))
                        promotion.prmt_desc = "PR running now"
                        Assert.True(handler.UpdateData(promotion))

                        Dim loaded As New clsPromotionMaster With {.prmt_code = promotion.prmt_code, .active = "Y"}
                        Assert.True(handler.LoadData(loaded))
                        Assert.Equal("PR running now", loaded.prmt_desc)
                        ' Only "PR running", valid from yesterday to tomorrow, counts as today's.
                        ' The January 2014 one is excluded.
                        Assert.Single(handler.listTodaysPromotion().Tables(0).Select("prmt_desc like 'PR %'"))
                        ' listDataCombo(True) keeps just the current promotion, while the call
                        ' without arguments lists both.
                        Assert.Single(handler.listDataCombo(True).Tables(0).Select("prmt_desc like 'PR %'"))
                        Assert.Equal(2, handler.listDataCombo().Tables(0).Select("prmt_desc like 'PR %'").Length)
                        ' After the delete, one PR promotion is left.
                        Assert.True(handler.DeleteData(promotion))
                        Assert.Single(handler.listData().Tables(0).Select("prmt_desc like 'PR %'"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Loyalty percentages per category, keyed by cat_code.
''' </summary>
Public Class ProductsLoyaltyTests

    <Fact>
    Public Sub AddsChangesListsAndDeletesPercentages()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Call New clsCategoryMasterHandler().InsertData("PY1", "Loyal phones", "TESTER")
                        Dim handler As New clsLoyaltyMasterDefHandler
                        Dim rate As New clsLoyaltyMasterDef With {.cat_code = "PY1", .lty_per = 2.5D, .created_by = "TESTER", .created_dt = Now,
                            .upd_by = "TESTER", .upd_dt = Now, .active = "Y"}
                        Assert.True(handler.InsertData(rate))
                        rate.lty_per = 3.25D
                        Assert.True(handler.UpdateData(rate))
                        Dim loaded As New clsLoyaltyMasterDef With {.cat_code = "PY1"}
                        Assert.True(handler.LoadData(loaded))
                        Assert.Equal(3.25D, loaded.lty_per)
                        ' listData joins the category master, so the row carries "Loyal phones".
                        ' The clause must qualify cat_code with the table name.
                        Dim listed As DataRow = Assert.Single(handler.listData(" where tbl_mst_loyalty_def.cat_code = 'PY1'").Tables(0).Rows)
                        Assert.Equal("Loyal phones", listed("cat_desc"))
                        Assert.Equal(1, handler.listCatCode("PY1"))
                        Assert.True(handler.DeleteData(rate))
                        Assert.Equal(0, handler.listCatCode("PY1"))
                        ' A second delete of the same category returns False because no row is
                        ' left.
                        Assert.False(handler.DeleteData(rate))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Export transfers are recorded, and the upload status is listed.
''' </summary>
Public Class ProductsUploadTests

    <Fact>
    Public Sub RecordsTheExportAndListsTheStatus()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.Exec("insert into tbl_fcc_export_transfer (trn_dt, stk_code, loc_code_from, loc_code_to, qty) values (getdate(), 'PUS', 'L1', 'L2', 3)")
                        Dim handler As New clsUpload_Handler
                        ' InsertData takes no arguments and is expected to return the string "0".
                        Assert.Equal("0", handler.InsertData())
                        Using reader As SqlDataReader = handler.listData()
                            Dim exported As Boolean = False
                            While reader.Read()
                                ' At least one EXPORT entry must exist, each with read_count_trans
                                ' of 1 or more. The flag catches the case where no such row comes
                                ' back at all.
                                If reader("trn_type") = "EXPORT" Then
                                    exported = True
                                    Assert.True(CInt(reader("read_count_trans")) >= 1)
                                End If
                            End While
                            Assert.True(exported)
                        End Using
                    End Sub)
    End Sub

End Class
