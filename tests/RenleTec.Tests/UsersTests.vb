Imports System.Data.SqlClient

''' <summary>
''' Rows the user, role and menu jobs need that no job of the project writes (locations, user
''' levels, modules, menus, stock, group definitions, page rights, features): parameterised INSERTs.
''' </summary>
Public NotInheritable Class UsersData

    Public Shared Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        ' With no values, the upper bound is -1, which gives an empty array. That lets plain
        ' statements, such as the user-level and menu inserts, go through the same path without
        ' parameters.
        Dim params(values.Length - 1) As SqlParameter
        For i As Integer = 0 To values.Length - 1
            ' This SqlParameter constructor infers the parameter's type from the runtime value. A
            ' string becomes text and an Integer becomes a number, with no explicit type given.
            params(i) = New SqlParameter("@p" & i, values(i))
        Next
        ' The parameters are passed in the same order they were numbered. The call returns nothing
        ' here, so a statement that fails surfaces as an exception from SqlHelper.
        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, sql, params)
    End Sub

    Public Shared Sub AddLocation(ByVal code As String, ByVal name As String, ByVal locType As String)
        ' Every location added here is active and carries province code P1. The user load test
        ' relies on that: it expects a user stored at UM1 to come back with province_code P1.
        Exec("INSERT INTO tbl_mst_location (loc_code, loc_name, loc_type, active, province_code) VALUES (@p0, @p1, @p2, 'Y', 'P1')", code, name, locType)
    End Sub

    ''' <summary>A user as the user master page fills it; the password goes in encrypted.</summary>
    Public Shared Function NewUser(ByVal code As String, ByVal name As String, ByVal userType As String, ByVal loc As String, ByVal level As String) As clsUserMaster
        ' NewUser only builds the object and does not save it. That lets tests change a field
        ' before InsertData (for example, setting active to N), or pass a same-code copy to
        ' UpdateData.
        Dim user As New clsUserMaster
        user.user_code = code
        user.user_name = name
        user.user_type = userType
        user.loc_code = loc
        ' The civil id and e-mail are built from the user code, so each distinct code gives
        ' distinct values without further input.
        user.civil_id = "CIV" & code
        user.addr1 = "Street 1"
        ' The user handler's allowed-address lookup reads addr2 back as the user's allowed
        ' addresses, so this field carries an address string, not a street line.
        user.addr2 = "10.0.0.1"
        user.phone = "555"
        user.email_id = code & "@example.com"
        ' The password is stored encrypted. Its plain text is "pw" followed by the code, so UM_A
        ' gets "pwUM_A". LoadData hands that plain text back, while LoadDataR returns the
        ' encrypted form, which the tests decrypt themselves.
        user.pwd = clsCryptography.Encrypt("pw" & code)
        user.upd_by = "ADMIN"
        user.upd_dt = Now
        user.created_by = "ADMIN"
        user.created_dt = Now
        user.active = "Y"
        ' m_level is the level code as a string. AddUser passes "1" unless a test names another
        ' level, such as "501", which it pairs with a matching user-level row.
        user.m_level = level
        Return user
    End Function

    ''' <summary>
    ''' Inserts a user and asserts that the insert succeeded, so a failed setup fails the test at
    ''' this point rather than in a later assertion.
    ''' </summary>
    Public Shared Sub AddUser(ByVal code As String, ByVal name As String, ByVal userType As String, ByVal loc As String, Optional ByVal level As String = "1")
        Assert.True(New clsUserMasterHandler().InsertData(NewUser(code, name, userType, loc, level)))
    End Sub

    ''' <summary>
    ''' Adds a group row under definition def with code code. The user tests use the group code as a
    ''' user's type, and the user loads return the group's description (for example, "Counter clerk"
    ''' for U501). Adding the same definition and code twice throws a SqlException, as the duplicate
    ''' group test shows.
    ''' </summary>
    Public Shared Sub AddGroup(ByVal def As String, ByVal code As String, ByVal desc As String)
        Dim group As New clsGroupMaster
        group.gp_code_def = def
        group.gp_code = code
        group.gp_desc = desc
        group.created_by = "ADMIN"
        group.created_dt = Now
        group.upd_by = "ADMIN"
        group.upd_dt = Now
        group.active = "Y"
        ' InsertData's Boolean result is asserted rather than returned, so callers that expect a
        ' refusal must catch the exception instead.
        Assert.True(New clsGroupMasterHandler().InsertData(group))
    End Sub

    ''' <summary>Adds a role through the role master and gives back its id.</summary>
    Public Shared Function AddRole(ByVal name As String) As Integer
        ' role_id is left unset because the database assigns it. It is recovered below by looking
        ' the role up by name.
        Dim role As New clsRoleMaster
        role.role_name = name
        role.created_by = "ADMIN"
        role.upd_by = "ADMIN"
        Assert.True(New clsRoleMasterHandler().InsertData(role))
        ' Finds the new id by filtering the full role list on role_name. The name must therefore
        ' be unique among roles, and a name with no match makes the (0) index throw. The Object
        ' cell is converted to Integer on return.
        Return New clsRoleMasterHandler().listData().Tables(0).Select("role_name='" & name & "'")(0)("role_id")
    End Function

    ''' <summary>Adds a function through the functionality master and gives back its id.</summary>
    Public Shared Function AddFunction(ByVal moduleId As Integer, ByVal menuId As Integer, ByVal name As String, ByVal order As Integer) As Integer
        ' Adds a function under a module and menu and returns its database id. Callers use that id
        ' for role mappings and deletes.
        Dim fn As New clsFunctionalityMaster
        fn.module_id = moduleId
        fn.menu_id = menuId
        fn.fn_name = name
        ' The path is derived from the name. "UF Invoice" becomes "~/UF Invoice.aspx", which the
        ' functionality load test checks.
        fn.fn_path = "~/" & name & ".aspx"
        ' order_id is the function's position within its menu. The tests pass it deliberately out
        ' of insertion order to see how lists come back.
        fn.order_id = order
        fn.created_by = "ADMIN"
        fn.upd_by = "ADMIN"
        Assert.True(New clsFunctionalityMasterHandler().InsertData(fn))
        ' The id is read back by fn_name. ExecuteScalar takes the first column of the first row,
        ' so function names must be unique across tests for the right id to come back.
        Return SqlHelper.ExecuteScalar(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, "SELECT fn_id FROM tbl_umt_functionality WHERE fn_name = @p0", New SqlParameter("@p0", name))
    End Function

    ''' <summary>
    ''' Turns one column of a DataTable into strings in row order. Assertions that compare against a
    ''' fixed array therefore check the order the handler's query produced, unless the test sorts
    ''' the result first.
    ''' </summary>
    Public Shared Function Column(ByVal table As DataTable, ByVal name As String) As String()
        Return (From row As DataRow In table.Rows Select CStr(row(name))).ToArray()
    End Function

    ''' <summary>
    ''' Drains a data reader into strings in the order read, then closes the reader. The
    ''' reader-returning handlers are checked through this method, and an empty result gives an
    ''' empty array, which the group-type lookup test expects.
    ''' </summary>
    Public Shared Function ReadColumn(ByVal reader As SqlDataReader, ByVal name As String) As String()
        Dim values As New List(Of String)
        While reader.Read()
            values.Add(CStr(reader(name)))
        End While
        ' The reader is closed here because the handlers hand it over open and the tests never
        ' close it themselves.
        reader.Close()
        Return values.ToArray()
    End Function

End Class

''' <summary>
''' User master tests. Each one prepares its own rows inside Harness.Run, with codes prefixed so
''' they do not meet rows from other tests.
''' </summary>
Public Class UsersMasterTests

    <Fact>
    Public Sub AddsLoadsChangesAndDeletesUsers()
        ' Every test calls EnsureDatabase first and then runs its body through Harness.Run. New
        ' tests need both calls in the same order.
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        UsersData.AddLocation("UM1", "Users Loc One", "S")
                        ' This user-level row is inserted with raw SQL because the tests have no
                        ' handler that writes levels. Level 501 is what the user load below reads
                        ' back as m_level.
                        UsersData.Exec("INSERT INTO tbl_mst_user_level (level_code, level_desc) VALUES (501, 'Level 501')")
                        UsersData.AddGroup("user", "U501", "Counter clerk")
                        UsersData.AddUser("UM_A", "Alia", "U501", "UM1", "501")
                        Dim handler As New clsUserMasterHandler
                        ' listDataNumber counts users with the given code. It gives 1 here and 0
                        ' once the user is deleted.
                        Assert.Equal(1, handler.listDataNumber("UM_A"))

                        Dim user As New clsUserMaster
                        user.user_code = "UM_A"
                        ' LoadData fills display fields from joined rows. The password comes back
                        ' decrypted, user_typ holds the group description, and loc_cd holds the
                        ' location name rather than its code.
                        Assert.True(handler.LoadData(user))
                        Assert.Equal("pwUM_A", user.pwd)
                        Assert.Equal("Counter clerk", user.user_typ)
                        Assert.Equal("Users Loc One", user.loc_cd)
                        Assert.Equal("501", user.m_level)
                        Assert.Equal("10.0.0.1", user.addr2)
                        Dim tested As New clsUserMaster With {.user_code = "UM_A"}
                        ' LoadDataTest signals success with an empty string rather than a Boolean.
                        ' It fills the same group description into user_typ.
                        Assert.Equal("", handler.LoadDataTest(tested))
                        Assert.Equal("Counter clerk", tested.user_typ)

                        ' UpdateData takes a whole user object, so a changed copy is built with
                        ' the same code. Only name and active differ here, and active is set to N.
                        Dim changed As clsUserMaster = UsersData.NewUser("UM_A", "Alia Changed", "U501", "UM1", "501")
                        changed.active = "N"
                        Assert.True(handler.UpdateData(changed))
                        ' ChangePassword needs only the code, the new encrypted password and
                        ' upd_by. The other fields stay empty.
                        Dim password As New clsUserMaster
                        password.user_code = "UM_A"
                        password.pwd = clsCryptography.Encrypt("new secret")
                        password.upd_by = "UM_A"
                        Assert.True(handler.ChangePassword(password))
                        Dim raw As New clsUserMaster
                        raw.user_code = "UM_A"
                        ' LoadDataR returns stored values as they are: the updated name and active
                        ' flag, the province code of the user's location, and the password still
                        ' encrypted.
                        Assert.True(handler.LoadDataR(raw))
                        Assert.Equal("Alia Changed", raw.user_name)
                        Assert.Equal("N", raw.active)
                        Assert.Equal("P1", raw.province_code)
                        Assert.Equal("new secret", clsCryptography.Decrypt(raw.pwd))

                        ' DeleteData returns True when it removes the user and False on a second
                        ' call, when no row with that code is left.
                        Assert.True(handler.DeleteData(raw))
                        Assert.Equal(0, handler.listDataNumber("UM_A"))
                        Assert.False(handler.DeleteData(raw))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Listing and search calls for one location. Three users are added there, two active and one
    ''' inactive.
    ''' </summary>
    <Fact>
    Public Sub ListsAndSearchesUsersOfALocation()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        UsersData.AddLocation("UM2", "Users Loc Two", "S")
                        UsersData.Exec("INSERT INTO tbl_mst_user_level (level_code, level_desc) VALUES (502, 'Level 502')")
                        UsersData.AddGroup("user", "U502", "Store keeper")
                        UsersData.AddUser("UM_B", "Zaid", "U502", "UM2", "502")
                        UsersData.AddUser("UM_C", "Badr", "U502", "UM2", "502")
                        Dim inactive As clsUserMaster = UsersData.NewUser("UM_D", "Mona", "U502", "UM2", "502")
                        inactive.active = "N"
                        Assert.True(New clsUserMasterHandler().InsertData(inactive))
                        Dim handler As New clsUserMasterHandler

                        ' listData returns every user of the location, inactive ones included,
                        ' ordered by user_name. listDataNew returns only the two active users, in
                        ' the same order.
                        Assert.Equal({"Badr", "Mona", "Zaid"}, UsersData.Column(handler.listData("UM2").Tables(0), "user_name"))
                        Assert.Equal({"Badr", "Zaid"}, UsersData.Column(handler.listDataNew("UM2").Tables(0), "user_name"))
                        ' SearchDataOrderByName appends the given SQL fragment to its condition,
                        ' and the fragment refers to the user table as US. Its rows also carry the
                        ' joined level description and group description.
                        Dim found As DataTable = handler.SearchDataOrderByName(" and US.loc_code='UM2' and US.active='Y'").Tables(0)
                        Assert.Equal({"Badr", "Zaid"}, UsersData.Column(found, "user_name"))
                        Assert.Equal("Level 502", found.Rows(0)("level_desc"))
                        Assert.Equal("Store keeper", found.Rows(0)("gp_desc"))
                        ' SearchData with no active filter returns all three users of UM2,
                        ' including UM_D.
                        Assert.Equal(3, handler.SearchData(" and US.loc_code='UM2'").Tables(0).Rows.Count)
                        Assert.Equal({"Badr", "Mona", "Zaid"}, UsersData.Column(handler.SearchDataByClasType(" and US.loc_code='UM2' ").Tables(0), "user_name"))
                        Assert.Contains("Level 502", UsersData.Column(clsUserMasterHandler.list_levels().Tables(0), "level_desc"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Duplicate-code handling. InsertData throws rather than returning False.
    ''' </summary>
    <Fact>
    Public Sub DuplicateUserCodeIsCountedAndRefused()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' The insert is asserted to succeed even though this test adds no location
                        ' row for UM9 and no group row for U502.
                        UsersData.AddUser("UM_E", "Eman", "U502", "UM9")
                        Dim handler As New clsUserMasterHandler
                        Assert.Equal(1, handler.listDataNumber("UM_E"))
                        ' The second insert with the same code raises a SqlException. Error number
                        ' 2627 is SQL Server's primary-key or unique-key violation.
                        Dim ex As SqlException = Assert.Throws(Of SqlException)(Function() handler.InsertData(UsersData.NewUser("UM_E", "Other", "U502", "UM9", "1")))
                        Assert.Equal(2627, ex.Number)
                    End Sub)
    End Sub

End Class

''' <summary>
''' User picker queries, filtered by location and user type.
''' </summary>
Public Class UsersPickerTests

    <Fact>
    Public Sub PicksActiveUsersByLocationAndType()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Four active users are added with types U004, U006 and U051 at UP1, and
                        ' U001 at UP2. An inactive U006 user is added below.
                        UsersData.AddUser("UP_S", "Sami", "U004", "UP1")
                        UsersData.AddUser("UP_T", "Tariq", "U006", "UP1")
                        UsersData.AddUser("UP_U", "Huda", "U051", "UP1")
                        UsersData.AddUser("UP_A", "Adel", "U001", "UP2")
                        Dim gone As clsUserMaster = UsersData.NewUser("UP_X", "Xena", "U006", "UP1", "1")
                        gone.active = "N"
                        Assert.True(New clsUserMasterHandler().InsertData(gone))
                        Dim handler As New clsUserMasterHandler

                        ' GetSalesUser for UP1 returns only the U004 user.
                        Assert.Equal({"UP_S"}, UsersData.Column(handler.GetSalesUser("UP1").Tables(0), "user_code"))
                        ' GetUserByLocCode leaves out the inactive UP_X. The row order is not
                        ' fixed by the call, so the codes are sorted before comparing.
                        Assert.Equal({"UP_S", "UP_T", "UP_U"}, UsersData.Column(handler.GetUserByLocCode("UP1").Tables(0), "user_code").OrderBy(Function(c) c).ToArray())
                        ' listUserforUserType matches U006 at UP1 and includes the inactive user.
                        Assert.Equal({"UP_T", "UP_X"}, UsersData.ReadColumn(handler.listUserforUserType("U006", "UP1"), "user_code").OrderBy(Function(c) c).ToArray())
                        ' Asking the active variant for U006 also returns the U051 user, in name
                        ' order. Asking for U004 returns only the U004 user.
                        Assert.Equal({"Huda", "Tariq"}, UsersData.ReadColumn(handler.listUserforUserTypeActive("U006", "UP1"), "user_name"))
                        Assert.Equal({"Sami"}, UsersData.ReadColumn(handler.listUserforUserTypeActive("U004", "UP1"), "user_name"))
                        ' The DS variant's second argument narrows the result to that user code.
                        ' UP_U, of type U051, is returned when U006 is asked for.
                        Assert.Equal({"UP_U"}, UsersData.Column(handler.listUserforUserTypeActiveDS("U006", "UP_U", "UP1").Tables(0), "user_code"))
                        ' With an empty location, listUserActive searches all locations. For U004
                        ' it returns the U004 user at UP1 and the U001 user at UP2, but not the
                        ' U006 user.
                        Dim active As String() = UsersData.Column(handler.listUserActive("U004", "").Tables(0), "user_code")
                        Assert.Contains("UP_S", active)
                        Assert.Contains("UP_A", active)
                        Assert.DoesNotContain("UP_T", active)
                    End Sub)
    End Sub

    ''' <summary>
    ''' Level lookup, the user-type check and the salesmen list.
    ''' </summary>
    <Fact>
    Public Sub TellsLevelUserTypeAndSalesmen()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        UsersData.AddGroup("user", "U503", "Acer sales")
                        UsersData.AddGroup("user", "U504", "Nokia sales")
                        UsersData.AddUser("USR1630", "Fahad", "U503", "UP3", "7")
                        UsersData.AddUser("USR660", "Ghanim", "U504", "UP3")
                        UsersData.AddUser("UP_Z", "Zainab", "U504", "UP3")
                        Dim handler As New clsUserMasterHandler

                        ' GetUserLevel returns the stored level as a string, and an empty string
                        ' for an unknown code.
                        Assert.Equal("7", handler.GetUserLevel("USR1630"))
                        Assert.Equal("", handler.GetUserLevel("UP_NONE"))
                        ' The user-type check is True for U503 and False for U504. It is also
                        ' False for a code that has no group row.
                        Assert.True(handler.isAcerUserType("U503"))
                        Assert.False(handler.isAcerUserType("U504"))
                        Assert.False(handler.isAcerUserType("U5XX"))
                        ' GetSalesmenInfos returns USR1630 and USR660 but not UP_Z, which has the
                        ' same type as USR660. The result therefore depends on the user codes, not
                        ' on the type.
                        Assert.Equal({"USR1630", "USR660"}, UsersData.Column(handler.GetSalesmenInfos().Tables(0), "user_code").OrderBy(Function(c) c).ToArray())
                    End Sub)
    End Sub

End Class

''' <summary>
''' Login log rows and their logout stamps.
''' </summary>
Public Class UsersLoginTests

    <Fact>
    Public Sub LogsLoginAndLogout()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsUserMasterHandler
                        ' The strings are passed ByRef. LoginUserInsert writes the new log id into
                        ' them.
                        Dim first As String = "", second As String = ""
                        ' LoginUserInsert returns the affected row count. The two calls come
                        ' back-to-back, so the second id is the first plus one.
                        Assert.Equal(1, handler.LoginUserInsert("UL_A", first))
                        Assert.Equal(1, handler.LoginUserInsert("UL_B", second))
                        Assert.Equal(CInt(first) + 1, CInt(second))
                        Assert.Equal(1, handler.LogoutUserUpdate("UL_A", first))
                        ' LogoutUserUpdate matches on both the user code and the log id. UL_A
                        ' paired with UL_B's id updates no row.
                        Assert.Equal(0, handler.LogoutUserUpdate("UL_A", second))
                        Dim log As DataTable = SqlHelper.ExecuteDataset(SqlHelper.m_CONNECTIONSTRING, CommandType.Text,
                            "SELECT log_id, user_code, logout_dt FROM tbl_mst_user_log WHERE user_code IN ('UL_A', 'UL_B') ORDER BY log_id").Tables(0)
                        Assert.Equal({"UL_A", "UL_B"}, UsersData.Column(log, "user_code"))
                        Assert.Equal(CInt(first), log.Rows(0)("log_id"))
                        Assert.False(IsDBNull(log.Rows(0)("logout_dt")))
                        ' Only the row that was logged out gets a logout_dt. The other row's
                        ' logout_dt stays NULL.
                        Assert.True(IsDBNull(log.Rows(1)("logout_dt")))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Allowed addresses and per-page rights for a user.
    ''' </summary>
    <Fact>
    Public Sub GivesAllowedAddressesAndPageRights()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        UsersData.AddUser("UL_C", "Camal", "U502", "UL9")
                        Dim user As New clsUserMaster
                        user.user_code = "UL_C"
                        Dim handler As New clsUserMasterHandler
                        ' GetAllowIPs returns the user's addr2 as set by NewUser, and an empty
                        ' string for a code with no user.
                        Assert.Equal("10.0.0.1", handler.GetAllowIPs(user))
                        user.user_code = "UL_NONE"
                        Assert.Equal("", handler.GetAllowIPs(user))

                        ' The category insert reports success as the string "1". The category
                        ' description is what the rights query shows as cat_desc.
                        Assert.Equal("1", New clsCategoryMasterHandler().InsertData("ULC1", "Users phones", "ADMIN"))
                        ' The three page-right rows are inserted directly. Two are for Sale.aspx,
                        ' one with a category and a function and one all NULL. The Other.aspx row
                        ' should not appear in a Sale.aspx query.
                        UsersData.Exec("INSERT INTO tbl_umt_role_functionality_pages (user_code, page_name, cat_code, model_code, functionality) VALUES ('UL_C', 'Sale.aspx', 'ULC1', NULL, 'discount')")
                        UsersData.Exec("INSERT INTO tbl_umt_role_functionality_pages (user_code, page_name, cat_code, model_code, functionality) VALUES ('UL_C', 'Sale.aspx', NULL, NULL, NULL)")
                        UsersData.Exec("INSERT INTO tbl_umt_role_functionality_pages (user_code, page_name, cat_code, model_code, functionality) VALUES ('UL_C', 'Other.aspx', NULL, NULL, 'x')")
                        ' GetRolesForUser filters by user and page. NULL function, category and
                        ' model values come back as empty strings, and the category code is shown
                        ' as its description.
                        Dim rights As DataTable = handler.GetRolesForUser("UL_C", "Sale.aspx").Tables(0)
                        Assert.Equal({"", "discount"}, UsersData.Column(rights, "functionality").OrderBy(Function(c) c).ToArray())
                        Assert.Equal({"", "Users phones"}, UsersData.Column(rights, "cat_desc").OrderBy(Function(c) c).ToArray())
                        Assert.Equal({"", ""}, UsersData.Column(rights, "model_desc"))

                        ' AddURLtoDB records the page against the user code in
                        ' tbl_mst_Functionality. It returns nothing, so the row is read back
                        ' directly.
                        handler.AddURLtoDB("UL_C", "Stock.aspx")
                        Assert.Equal("Stock.aspx", SqlHelper.ExecuteScalar(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, "SELECT URL FROM tbl_mst_Functionality WHERE user_code = 'UL_C'"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Role master tests.
''' </summary>
Public Class UsersRoleMasterTests

    <Fact>
    Public Sub AddsLoadsChangesAndDeletesRoles()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim id As Integer = UsersData.AddRole("UR Cashier")
                        Dim other As Integer = UsersData.AddRole("UR Auditor")
                        Dim handler As New clsRoleMasterHandler
                        Dim names As String() = UsersData.Column(handler.listData().Tables(0), "role_name")
                        ' listData is ordered by role_name. "UR Auditor" therefore comes before
                        ' "UR Cashier", even though it was added second.
                        Assert.True(Array.IndexOf(names, "UR Auditor") < Array.IndexOf(names, "UR Cashier"))

                        Dim role As New clsRoleMaster
                        role.role_id = id
                        role.role_name = "UR Head cashier"
                        role.upd_by = "ADMIN"
                        Assert.True(handler.UpdateData(role))
                        Dim loaded As New clsRoleMaster
                        loaded.role_id = id
                        Assert.True(handler.LoadData(loaded))
                        Assert.Equal("UR Head cashier", loaded.role_name)

                        ' DeleteData reports its result as the string "True". After the row is
                        ' gone, UpdateData on the same id returns False.
                        Assert.Equal("True", handler.DeleteData(role))
                        Assert.DoesNotContain("UR Head cashier", UsersData.Column(handler.listData().Tables(0), "role_name"))
                        Assert.False(handler.UpdateData(role))
                    End Sub)
    End Sub

    ''' <summary>
    ''' A role still mapped to a user is not deleted.
    ''' </summary>
    <Fact>
    Public Sub KeepsARoleThatUsersHold()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim role As New clsRoleMaster
                        role.role_id = UsersData.AddRole("UR Held")
                        ' The user-role mapping takes role ids as a comma-separated string. A
                        ' single id is passed here.
                        Call New clsUserRoleMappingHandler().Insert("UR_HOLDER", CStr(role.role_id), "ADMIN")
                        ' The delete returns the string "False", and the role stays in the list.
                        Assert.Equal("False", New clsRoleMasterHandler().DeleteData(role))
                        Assert.Contains("UR Held", UsersData.Column(New clsRoleMasterHandler().listData().Tables(0), "role_name"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Store location assignment through the role handler.
    ''' </summary>
    <Fact>
    Public Sub AssignsStoreLocations()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        UsersData.AddLocation("URW1", "Users Store One", "W")
                        UsersData.AddLocation("URW2", "Users Store Two", "W")
                        UsersData.AddLocation("URS1", "Users Showroom", "S")
                        Dim handler As New clsRoleMasterHandler
                        ' The free list holds the W-type stores and not the S-type showroom. Once
                        ' a store is assigned, it drops out of this list.
                        Dim free As String() = UsersData.Column(handler.GetAllLocationData().Tables(0), "loc_code")
                        Assert.Contains("URW1", free)
                        Assert.DoesNotContain("URS1", free)
                        Assert.Equal(1, handler.InsertLocationData("UR_KEEPER", "URW1"))
                        free = UsersData.Column(handler.GetAllLocationData().Tables(0), "loc_code")
                        Assert.DoesNotContain("URW1", free)
                        Assert.Contains("URW2", free)
                        ' GetLocationData lists assigned locations with their names.
                        Dim assigned As DataRow() = handler.GetLocationData().Tables(0).Select("loc_code='URW1'")
                        Assert.Equal("Users Store One", assigned(0)("loc_name"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Service commission dates. Each date is split into day, month and year strings.
    ''' </summary>
    <Fact>
    Public Sub SetsServiceCommissionDates()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsRoleMasterHandler
                        handler.InsertStartDateForBounse("1", "3", "2026")
                        handler.InsertEndDateForBounse("31", "3", "2026")
                        ' Each call stores one row in tbl_mst_ranges: day in range1, month in
                        ' range2 and year in given_value. The start row has type_code SerCommFrom
                        ' and the end row SerCommTo.
                        Assert.Equal(2, CInt(ProductsData.Scalar("select count(*) from tbl_mst_ranges where given_value = 2026 and range2 = 3 and " &
                            "((type_code = 'SerCommFrom' and range1 = 1) or (type_code = 'SerCommTo' and range1 = 31))")))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Parent grouping of stock items.
    ''' </summary>
    <Fact>
    Public Sub GroupsSparePartsUnderParents()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        For Each code As String In New String() {"URSP1", "URSP2"}
                            ' Two active stock rows with cat_code '02' are inserted. The code
                            ' doubles as the description through the shared @p0.
                            UsersData.Exec("INSERT INTO tbl_mst_stock (stk_code, cat_code, active, stk_desc, upd_by, lty_per) VALUES (@p0, '02', 'Y', @p0, 'ADMIN', 0)", code)
                        Next
                        Dim handler As New clsRoleMasterHandler
                        ' InsertParentData returns 1 for the row it adds. The child is then listed
                        ' under its parent and no longer among the ungrouped items from
                        ' GetAllSpareParts.
                        Assert.Equal(1, handler.InsertParentData("URPARENT", "URSP1"))
                        Assert.Equal({"URSP1"}, UsersData.Column(handler.GetStkCodeByParent("URPARENT").Tables(0), "stk_code"))
                        Dim spares As String() = UsersData.Column(handler.GetAllSpareParts().Tables(0), "stk_code")
                        Assert.Contains("URSP2", spares)
                        Assert.DoesNotContain("URSP1", spares)
                        Assert.Equal("URPARENT", handler.GetParents().Tables(0).Select("stk_code='URSP1'")(0)("parent"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Discount start and study interval dates.
    ''' </summary>
    <Fact>
    Public Sub SetsDiscountAndStudyDates()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsRoleMasterHandler
                        ' The fourth argument of both calls is stored as the description text. The
                        ' discount date uses type_code disDate and the study date uses Interval.
                        handler.InsertStartDateFordis("15", "3", "2014", "6")
                        handler.InsertStartDateForStudy("1", "12", "2015", "2")
                        Dim ranges As DataTable = SqlHelper.ExecuteDataset(SqlHelper.m_CONNECTIONSTRING, CommandType.Text,
                            "SELECT type_code, range1, range2, given_value, description FROM tbl_mst_ranges WHERE type_code IN ('disDate', 'Interval') ORDER BY type_code").Tables(0)
                        Assert.Equal({"disDate", "Interval"}, UsersData.Column(ranges, "type_code"))
                        ' The numeric columns are converted with CDec so the comparison does not
                        ' depend on the SQL column type. Day, month and year sit in range1, range2
                        ' and given_value.
                        Assert.Equal({15D, 3D, 2014D}, {CDec(ranges.Rows(0)("range1")), CDec(ranges.Rows(0)("range2")), CDec(ranges.Rows(0)("given_value"))})
                        Assert.Equal("6", ranges.Rows(0)("description"))
                        Assert.Equal({1D, 12D, 2015D}, {CDec(ranges.Rows(1)("range1")), CDec(ranges.Rows(1)("range2")), CDec(ranges.Rows(1)("given_value"))})
                        Assert.Equal("2", ranges.Rows(1)("description"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Function-to-role mapping, scoped by module.
''' </summary>
Public Class UsersRoleFunctionalityTests

    <Fact>
    Public Sub MapsFunctionsToARolePerModule()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Menus are inserted directly. No module rows are added for 951 or 952.
                        UsersData.Exec("INSERT INTO tbl_umt_menu (menu_id, menu_name, module_id, order_id) VALUES (9511, 'URF Sales', 951, 1)")
                        UsersData.Exec("INSERT INTO tbl_umt_menu (menu_id, menu_name, module_id, order_id) VALUES (9521, 'URF Service', 952, 1)")
                        Dim a As Integer = UsersData.AddFunction(951, 9511, "URF Invoice", 1)
                        Dim b As Integer = UsersData.AddFunction(951, 9511, "URF Return", 2)
                        Dim c As Integer = UsersData.AddFunction(951, 9511, "URF Quote", 3)
                        Dim d As Integer = UsersData.AddFunction(952, 9521, "URF Repair", 1)
                        Dim role As Integer = UsersData.AddRole("URF Seller")
                        Dim handler As New clsRoleFunctionalityMappingHandler

                        ' Insert returns the number of mappings written for that module. The two
                        ' comma-separated ids give 2.
                        Assert.Equal(2, handler.Insert(role, 951, a & "," & b, "ADMIN"))
                        Assert.Equal(1, handler.Insert(role, 952, CStr(d), "ADMIN"))
                        Assert.Equal({"URF Invoice", "URF Return"}, UsersData.ReadColumn(handler.listAssignedFunctionality(role, "951"), "fn_name"))
                        ' Without a module argument, the assigned list spans both modules. Its
                        ' order is not relied on, so it is sorted.
                        Assert.Equal({"URF Invoice", "URF Repair", "URF Return"}, UsersData.ReadColumn(handler.listAssignedFunctionality(role), "fn_name").OrderBy(Function(n) n).ToArray())
                        Assert.Equal({"URF Quote"}, UsersData.ReadColumn(handler.listUnAssignedFunctionality(role, "951"), "fn_name"))

                        ' A second Insert for module 951 replaces that module's mappings. Invoice
                        ' becomes unassigned, and Return and Quote are assigned.
                        handler.Insert(role, 951, b & "," & c, "ADMIN")
                        Assert.Equal({"URF Quote", "URF Return"}, UsersData.ReadColumn(handler.listAssignedFunctionality(role, "951"), "fn_name"))
                        Assert.Equal({"URF Invoice"}, UsersData.ReadColumn(handler.listUnAssignedFunctionality(role, "951"), "fn_name"))
                        ' functionRoles lists the roles that hold a function id passed as a
                        ' string.
                        Assert.Equal({"URF Seller"}, UsersData.Column(New clsRoleMasterHandler().functionRoles(CStr(c)).Tables(0), "role_name"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Role assignment to a user.
''' </summary>
Public Class UsersUserRoleTests

    <Fact>
    Public Sub MapsRolesToAUser()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        UsersData.AddUser("UUR_A", "Amal", "U502", "UUR9")
                        Dim clerk As Integer = UsersData.AddRole("UUR Clerk")
                        Dim boss As Integer = UsersData.AddRole("UUR Boss")
                        Dim guest As Integer = UsersData.AddRole("UUR Guest")
                        Dim handler As New clsUserRoleMappingHandler

                        ' Insert returns the number of roles mapped. listAssignedRoles comes back
                        ' in role_name order, so Boss is listed before Clerk.
                        Assert.Equal(2, handler.Insert("UUR_A", clerk & "," & boss, "ADMIN"))
                        Assert.Equal({"UUR Boss", "UUR Clerk"}, UsersData.ReadColumn(handler.listAssignedRoles("UUR_A"), "role_name"))
                        Dim free As String() = UsersData.ReadColumn(handler.listUnAssignedRoles("UUR_A"), "role_name")
                        Assert.Contains("UUR Guest", free)
                        Assert.DoesNotContain("UUR Clerk", free)
                        Assert.Equal({"UUR_A"}, UsersData.Column(New clsRoleMasterHandler().roleUsers(CStr(boss)).Tables(0), "user_code"))

                        ' A later Insert replaces the user's roles. Only Guest remains, and the
                        ' Boss role then has no users.
                        handler.Insert("UUR_A", CStr(guest), "ADMIN")
                        Assert.Equal({"UUR Guest"}, UsersData.ReadColumn(handler.listAssignedRoles("UUR_A"), "role_name"))
                        Assert.Empty(New clsRoleMasterHandler().roleUsers(CStr(boss)).Tables(0).Rows)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Functionality master tests.
''' </summary>
Public Class UsersFunctionalityTests

    <Fact>
    Public Sub AddsLoadsChangesListsAndDeletesFunctions()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        UsersData.Exec("INSERT INTO tbl_umt_module (module_id, module_name) VALUES (961, 'UF Sales')")
                        UsersData.Exec("INSERT INTO tbl_umt_menu (menu_id, menu_name, module_id, order_id) VALUES (9611, 'UF Counter', 961, 1)")
                        ' The functions are added with order ids 2 then 1, so lists that follow
                        ' order_id differ from insertion order.
                        Dim first As Integer = UsersData.AddFunction(961, 9611, "UF Invoice", 2)
                        Dim second As Integer = UsersData.AddFunction(961, 9611, "UF Cash", 1)
                        Dim handler As New clsFunctionalityMasterHandler

                        Dim fn As New clsFunctionalityMaster
                        fn.fn_id = first
                        Assert.True(handler.LoadData(fn))
                        ' LoadData fills the name, the derived path, the menu id and the order id
                        ' from the stored row.
                        Assert.Equal({"UF Invoice", "~/UF Invoice.aspx", "9611", "2"}, {fn.fn_name, fn.fn_path, CStr(fn.menu_id), CStr(fn.order_id)})
                        fn.fn_name = "UF Sale invoice"
                        fn.upd_by = "ADMIN"
                        Assert.True(handler.UpdateData(fn))

                        ' listData carries menu_name from the menu row. It is filtered here to
                        ' module 961 with DataTable.Select.
                        Dim listed As DataRow() = handler.listData().Tables(0).Select("module_id=961")
                        Assert.Equal({"UF Cash", "UF Sale invoice"}, listed.Select(Function(r) CStr(r("fn_name"))).ToArray())
                        Assert.Equal("UF Counter", listed(0)("menu_name"))
                        ' Searchlist appends the fragment to its condition, and the fragment
                        ' refers to the function table as UF.
                        Assert.Equal({"UF Sale invoice"}, UsersData.Column(handler.Searchlist(" AND UF.fn_name LIKE 'UF Sale%' ").Tables(0), "fn_name"))
                        Assert.Equal({"UF Cash", "UF Sale invoice"}, UsersData.ReadColumn(handler.listFunctionalityforMenu("961", "9611"), "fn_name").OrderBy(Function(n) n).ToArray())

                        fn.fn_id = second
                        ' An unmapped function is deleted, and DeleteData reports that as the
                        ' string "True".
                        Assert.Equal("True", handler.DeleteData(fn))
                        Assert.Equal({"UF Sale invoice"}, UsersData.ReadColumn(handler.listFunctionalityforMenu("961", "9611"), "fn_name"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' A function held by a role is not deleted.
    ''' </summary>
    <Fact>
    Public Sub KeepsAFunctionThatARoleHolds()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim fn As New clsFunctionalityMaster
                        ' No module or menu rows exist for 962 or 9621, yet the menu listing below
                        ' still finds the function by those ids.
                        fn.fn_id = UsersData.AddFunction(962, 9621, "UF Held", 1)
                        Call New clsRoleFunctionalityMappingHandler().Insert(UsersData.AddRole("UF Holder"), 962, CStr(fn.fn_id), "ADMIN")
                        ' The delete returns "False", and the function stays listed for its menu.
                        Assert.Equal("False", New clsFunctionalityMasterHandler().DeleteData(fn))
                        Assert.Equal({"UF Held"}, UsersData.ReadColumn(New clsFunctionalityMasterHandler().listFunctionalityforMenu("962", "9621"), "fn_name"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Menu load and per-user menu lists.
''' </summary>
Public Class UsersMenuTests

    <Fact>
    Public Sub LoadsMenusOfAModuleAndOfAUser()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' UMN Reports gets order 2 and UMN Masters order 1. Only UMN Reports' two
                        ' functions are mapped to the role, and the role is given to UMN_A.
                        UsersData.Exec("INSERT INTO tbl_umt_menu (menu_id, menu_name, module_id, order_id) VALUES (9711, 'UMN Reports', 971, 2)")
                        UsersData.Exec("INSERT INTO tbl_umt_menu (menu_id, menu_name, module_id, order_id) VALUES (9712, 'UMN Masters', 971, 1)")
                        Dim a As Integer = UsersData.AddFunction(971, 9711, "UMN Daily", 1)
                        Dim b As Integer = UsersData.AddFunction(971, 9711, "UMN Monthly", 2)
                        UsersData.AddFunction(971, 9712, "UMN Stock", 1)
                        Dim role As Integer = UsersData.AddRole("UMN Reader")
                        Call New clsRoleFunctionalityMappingHandler().Insert(role, 971, a & "," & b, "ADMIN")
                        Call New clsUserRoleMappingHandler().Insert("UMN_A", CStr(role), "ADMIN")
                        Dim handler As New clsMenuMasterHandler

                        Dim menu As New clsMenuMaster
                        menu.menu_id = 9711
                        Assert.True(handler.LoadData(menu))
                        Assert.Equal({"UMN Reports", "971", "2"}, {menu.menu_name, CStr(menu.module_id), CStr(menu.order_id)})
                        ' listMenuforModule returns the module's menus. Masters comes first, the
                        ' one with order 1.
                        Assert.Equal({"UMN Masters", "UMN Reports"}, UsersData.Column(handler.listMenuforModule("971").Tables(0), "menu_name"))
                        ' listData for a user returns only menus holding a function the user
                        ' reaches through a role. Masters' function is unmapped, so it is left
                        ' out.
                        Assert.Equal({"UMN Reports"}, UsersData.Column(handler.listData("UMN_A").Tables(0), "menu_name"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Module load and listing.
''' </summary>
Public Class UsersModuleTests

    <Fact>
    Public Sub LoadsAndListsModules()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        UsersData.Exec("INSERT INTO tbl_umt_module (module_id, module_name) VALUES (981, 'UMD Service')")
                        UsersData.Exec("INSERT INTO tbl_umt_module (module_id, module_name) VALUES (982, 'UMD Accounts')")
                        Dim handler As New clsModuleMasterHandler
                        Dim item As New clsModuleMaster
                        item.module_id = 981
                        Assert.True(handler.LoadData(item))
                        Assert.Equal("UMD Service", item.module_name)
                        Dim names As String() = UsersData.Column(handler.listData().Tables(0), "module_name")
                        ' The accounts module (982) is listed before the service module (981). The
                        ' list therefore follows module_name, not module_id.
                        Assert.True(Array.IndexOf(names, "UMD Accounts") < Array.IndexOf(names, "UMD Service"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' General per-user queries.
''' </summary>
Public Class UsersGeneralQueryTests

    <Fact>
    Public Sub ListsFunctionsReportMenusAndRolesOfAUser()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' The module and menu ids 3/20 and 2/28 are the ones the report-menu
                        ' queries select on. The function added first gets order 2.
                        Dim late As Integer = UsersData.AddFunction(3, 20, "UGQ Stock report", 2)
                        Dim early As Integer = UsersData.AddFunction(3, 20, "UGQ Sales report", 1)
                        Dim acer As Integer = UsersData.AddFunction(2, 28, "UGQ Acer report", 1)
                        Dim role As Integer = UsersData.AddRole("UGQ Reports")
                        Call New clsRoleFunctionalityMappingHandler().Insert(role, 3, late & "," & early, "ADMIN")
                        Call New clsRoleFunctionalityMappingHandler().Insert(role, 2, CStr(acer), "ADMIN")
                        Call New clsUserRoleMappingHandler().Insert("UGQ_A", CStr(role), "ADMIN")
                        Dim query As New clsGeneralQuery

                        ' ListFunctionalityforUser returns all three of the user's functions
                        ' through the role, in fn_name order.
                        Assert.Equal({"UGQ Acer report", "UGQ Sales report", "UGQ Stock report"}, UsersData.Column(query.ListFunctionalityforUser("UGQ_A").Tables(0), "fn_name"))
                        ' ListReportMenu returns only the module 3 functions. ListAcerReportMenu
                        ' returns only the module 2 one.
                        Assert.Equal({"UGQ Sales report", "UGQ Stock report"}, UsersData.Column(query.ListReportMenu("UGQ_A").Tables(0), "fn_name"))
                        Assert.Equal({"UGQ Acer report"}, UsersData.Column(query.ListAcerReportMenu("UGQ_A").Tables(0), "fn_name"))
                        Assert.Equal({"UGQ Reports"}, UsersData.ReadColumn(query.ListRolesforUser("UGQ_A"), "role_name"))

                        UsersData.Exec("INSERT INTO tbl_mst_group_def (gp_code_def, gp_desc_def) VALUES ('UGQ', 'User kinds')")
                        UsersData.AddGroup("UGQ", "K1", "Kind one")
                        ' listUserType returns the group description for a definition and code,
                        ' and an empty result when the code has no row.
                        Assert.Equal({"Kind one"}, UsersData.ReadColumn(query.listUserType("UGQ", "K1"), "gp_desc"))
                        Assert.Empty(UsersData.ReadColumn(query.listUserType("UGQ", "K2"), "gp_desc"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Page authentication across user, group and common grants.
    ''' </summary>
    <Fact>
    Public Sub AuthenticatesPagesGrantedToTheUserOrHisGroups()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Features 901 and 902 are active. Feature 903 has status 0 and is granted
                        ' directly to the user anyway.
                        UsersData.Exec("INSERT INTO tbl_Feature_Master (Link_URL, status, Feature_ID) VALUES ('/ugq/own.aspx', 1, 901)")
                        UsersData.Exec("INSERT INTO tbl_Feature_Master (Link_URL, status, Feature_ID) VALUES ('/ugq/group.aspx', 1, 902)")
                        UsersData.Exec("INSERT INTO tbl_Feature_Master (Link_URL, status, Feature_ID) VALUES ('/ugq/off.aspx', 0, 903)")
                        UsersData.Exec("INSERT INTO tbl_User_Feature (Feature_ID, Active_YN, EMP_Code) VALUES (901, 1, 'UGQ_E')")
                        UsersData.Exec("INSERT INTO tbl_User_Feature (Feature_ID, Active_YN, EMP_Code) VALUES (903, 1, 'UGQ_E')")
                        UsersData.Exec("INSERT INTO tbl_Group_Feature (Feature_ID, Active_YN, Group_ID) VALUES (902, 1, 77)")
                        UsersData.Exec("INSERT INTO tbl_User_Group (Group_ID, EMP_Code) VALUES (77, 'UGQ_E')")
                        UsersData.Exec("INSERT INTO tbl_General_Files (Link_URL) VALUES ('/ugq/help.aspx')")
                        Dim query As New clsGeneralQuery

                        ' AuthenticateUser returns "True" for a page granted to the employee code,
                        ' or through a group the code belongs to, or listed in tbl_General_Files.
                        Assert.Equal("True", query.AuthenticateUser("UGQ_E", "/ugq/own.aspx"))
                        Assert.Equal("True", query.AuthenticateUser("UGQ_E", "/ugq/group.aspx"))
                        Assert.Equal("True", query.AuthenticateUser("UGQ_E", "/ugq/help.aspx"))
                        ' The status 0 feature is refused despite the user's own grant. Another
                        ' code is refused the user's page.
                        Assert.Equal("False", query.AuthenticateUser("UGQ_E", "/ugq/off.aspx"))
                        Assert.Equal("False", query.AuthenticateUser("UGQ_O", "/ugq/own.aspx"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Group master tests.
''' </summary>
Public Class UsersGroupTests

    <Fact>
    Public Sub AddsLoadsChangesListsAndSearchesGroups()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        UsersData.Exec("INSERT INTO tbl_mst_group_def (gp_code_def, gp_desc_def) VALUES ('UGP', 'Pay modes')")
                        UsersData.AddGroup("UGP", "P1", "Cash")
                        UsersData.AddGroup("UGP", "P2", "Card")
                        Dim handler As New clsGroupMasterHandler

                        Dim group As New clsGroupMaster
                        group.gp_code_def = "UGP"
                        group.gp_code = "P2"
                        ' LoadData finds a group by definition and code together and fills its
                        ' description.
                        Assert.True(handler.LoadData(group))
                        Assert.Equal("Card", group.gp_desc)
                        group.gp_desc = "Credit card"
                        group.remarks = "visa"
                        group.active = "N"
                        group.upd_dt = Now
                        ' The update changes the description, sets remarks and makes the group
                        ' inactive.
                        Assert.True(handler.UpdateData(group))

                        ' listDataForGpCodeDef returns only active groups of the definition, so
                        ' the now-inactive P2 drops out.
                        Assert.Equal({"Cash"}, UsersData.Column(handler.listDataForGpCodeDef("UGP").Tables(0), "gp_desc"))
                        ' listData keeps inactive groups and carries the definition's description.
                        ' Select sorts the rows by gp_code.
                        Dim listed As DataRow() = handler.listData().Tables(0).Select("gp_code_def='UGP'", "gp_code")
                        Assert.Equal({"Cash", "Credit card"}, listed.Select(Function(r) CStr(r("gp_desc"))).ToArray())
                        Assert.Equal("Pay modes", listed(1)("gp_desc_def"))
                        ' SearchData takes a whole WHERE clause, including the keyword, with
                        ' columns qualified by tbl_mst_group.
                        Assert.Equal({"visa"}, UsersData.Column(handler.SearchData(" where tbl_mst_group.gp_code_def='UGP' and tbl_mst_group.active='N'").Tables(0), "remarks"))
                        Assert.Contains("Pay modes", UsersData.Column(handler.listData1().Tables(0), "gp_desc_def"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Duplicate group codes.
    ''' </summary>
    <Fact>
    Public Sub DuplicateGroupCodeIsCountedAndRefused()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        UsersData.AddGroup("UGD", "D1", "Once")
                        Dim handler As New clsGroupMasterHandler
                        ' CheckGpDefCode counts the groups with that definition and code: 1 for an
                        ' existing pair, 0 otherwise.
                        Assert.Equal(1, handler.CheckGpDefCode("UGD", "D1"))
                        Assert.Equal(0, handler.CheckGpDefCode("UGD", "D2"))
                        ' Adding the same pair again throws from inside AddGroup with SQL Server's
                        ' duplicate-key number 2627.
                        Dim ex As SqlException = Assert.Throws(Of SqlException)(Sub() UsersData.AddGroup("UGD", "D1", "Twice"))
                        Assert.Equal(2627, ex.Number)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Notice master tests.
''' </summary>
Public Class UsersMessageTests

    <Fact>
    Public Sub AddsLoadsChangesListsAndDeletesNotices()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsMessageMasterHandler
                        For Each text As String In New String() {"UMS current", "UMS expired"}
                            Dim notice As New clsMessageMaster
                            notice.msg = text
                            notice.loc_type = "Q"
                            notice.from_dt = Today.AddDays(-10)
                            ' Both notices start ten days back. One ends tomorrow and the other
                            ' ended yesterday.
                            notice.to_dt = If(text = "UMS current", Today.AddDays(1), Today.AddDays(-1))
                            notice.created_by = "ADMIN"
                            notice.created_dt = Now
                            notice.upd_by = "ADMIN"
                            notice.upd_dt = Now
                            notice.active = "Y"
                            Assert.True(handler.InsertData(notice))
                        Next
                        ' ListDataforLocType returns only notices whose date range covers today,
                        ' so the expired one is left out.
                        Assert.Equal({"UMS current"}, UsersData.Column(handler.ListDataforLocType("Q").Tables(0), "msg"))

                        Dim loaded As New clsMessageMaster
                        ' The id of the expired notice is taken from listData by its text.
                        loaded.msg_id = handler.listData().Tables(0).Select("msg='UMS expired'")(0)("msg_id")
                        Assert.True(handler.LoadData(loaded))
                        Assert.Equal(Today.AddDays(-1), loaded.to_dt)
                        ' Moving to_dt to today brings the notice back into the current list, so
                        ' an end date of today still counts as current.
                        loaded.to_dt = Today
                        loaded.msg = "UMS extended"
                        Assert.True(handler.UpdateData(loaded))
                        Assert.Equal({"UMS current", "UMS extended"}, UsersData.Column(handler.ListDataforLocType("Q").Tables(0), "msg").OrderBy(Function(m) m).ToArray())

                        ' DeleteData reports "True" once. Afterwards LoadData fails and a second
                        ' delete reports "False".
                        Assert.Equal("True", handler.DeleteData(loaded))
                        Assert.False(handler.LoadData(loaded))
                        Assert.Equal("False", handler.DeleteData(loaded))
                    End Sub)
    End Sub

End Class
