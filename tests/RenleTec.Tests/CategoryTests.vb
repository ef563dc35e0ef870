Imports System.Data.SqlClient

Public Class CategoryMasterTests

    <Fact>
    Public Sub AddsChangesListsAndDeletesCategories()
        ' Each test here inserts its own category codes (CT1 and CT2 here, CT3 and UT9 below), so
        ' the rows one test checks are not the rows another test writes.
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsCategoryMasterHandler
                        ' InsertData, UpdateData and DeleteCategoryData return the number of
                        ' affected rows as a string, so "1" means exactly one row was written.
                        Assert.Equal("1", handler.InsertData("CT1", "Phones", "U1"))
                        Assert.Equal("1", handler.InsertData("CT2", "Chargers", "U1"))
                        Assert.Equal("1", handler.UpdateData("CT2", "Accessories", "U2"))
                        ' listDataNew with no argument returns every category. DataTable.Select
                        ' keeps only this test's two codes and sorts them by cat_desc ascending,
                        ' so the renamed CT2 ("Accessories") comes before CT1 ("Phones").
                        Dim rows = handler.listDataNew().Tables(0).Select("cat_code in ('CT1','CT2')", "cat_desc")
                        Assert.Equal(2, rows.Length)
                        Assert.Equal("Accessories", rows(0)("cat_desc"))
                        Assert.Equal("Phones", rows(1)("cat_desc"))
                        Assert.Equal("Phones", handler.listDataNew("where cat_code = 'CT1'").Tables(0).Rows(0)("cat_desc"))
                        ' The upd_by column shows that UpdateData recorded "U2", which replaced
                        ' the "U1" given at insert.
                        Assert.Equal("U2", handler.listData("where cat_code = 'CT2'").Tables(0).Rows(0)("upd_by"))
                        Assert.Equal("1", handler.DeleteCategoryData("CT1"))
                        ' Deleting a code that is already gone raises no error and reports "0"
                        ' affected rows.
                        Assert.Equal("0", handler.DeleteCategoryData("CT1"))
                        Assert.Equal(0, handler.listData("where cat_code = 'CT1'").Tables(0).Rows.Count)
                    End Sub)
    End Sub

    <Fact>
    Public Sub RefusesADuplicateCode()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsCategoryMasterHandler
                        handler.InsertData("CT3", "Tablets", "U1")
                        ' 2627 is the SQL Server error number for a primary key or unique key
                        ' violation. The read that follows shows that the first description,
                        ' "Tablets", is kept.
                        Dim ex = Assert.Throws(Of SqlException)(Sub() handler.InsertData("CT3", "Other", "U1"))
                        Assert.Equal(2627, ex.Number)
                        Assert.Equal("Tablets", handler.listData("where cat_code = 'CT3'").Tables(0).Rows(0)("cat_desc"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub GivesTheCategoriesOfAUserType()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        For Each code As String In New String() {"CA", "CB"}
                            ' The user type links are seeded with parameterised SQL straight into
                            ' tbl_umt_usertype_category, bypassing the handler.
                            SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
                                "insert into tbl_umt_usertype_category (user_type, cat_code) values (@type, @cat)", _
                                New SqlParameter("@type", "UT9"), New SqlParameter("@cat", code))
                        Next
                        Dim handler As New clsCategoryMasterHandler
                        ' The plain form joins the codes with commas. The Cond form wraps each
                        ' code in single quotes, which suits an SQL IN list. A user type with no
                        ' rows gives an empty string.
                        Assert.Equal("CA,CB", handler.getCategoryConstraints("UT9"))
                        Assert.Equal("'CA','CB'", handler.getCategoryConstraintsCond("UT9"))
                        Assert.Equal("", handler.getCategoryConstraints("UT0"))
                    End Sub)
    End Sub

End Class
