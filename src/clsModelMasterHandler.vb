''' <summary>
''' Reads and writes model master records in tbl_mst_model, running every statement through
''' SqlHelper with a connection string looked up in AppSettings under the key stored in the
''' session's DBConnection entry, so each method needs a live HttpContext whose session holds that
''' value. Inserts, updates and deletes go through stored procedures bound from a clsModelMaster,
''' while lookups build SQL text, some parameterised and some by splicing caller-supplied fragments.
''' LoadData fills a clsModelMaster in place, the list and search methods return DataSets, and
''' ListDatawithStockDesc returns an open reader the caller must close. getModelConstraintsCond
''' turns getModelConstraints rows into a quoted list of the shape listModelData splices into its IN
''' and NOT IN filters. Each query method except get_cct_model passes failures to
''' fccException.GetErrorMessage with a context string and then rethrows.
''' </summary>
Public Class clsModelMasterHandler

    ''' <summary>
    ''' The shared constructor runs once, before the class is first used, and registers the class
    ''' name with SecurityInfo; several methods below register it again together with their own
    ''' method name.
    ''' </summary>
    Shared Sub New()
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
    End Sub

    ''' <summary>
    ''' Runs spr_getModelConstraints for the given user type and joins the first column of every
    ''' returned row into one comma-separated string, for example rows A, B, C give "A,B,C".
    ''' </summary>
    Public Function getModelConstraints(ByVal strUserType As String) As String
        Try
            Dim arrParams(0) As SqlClient.SqlParameter
            arrParams(0) = New SqlClient.SqlParameter("@strUserType", strUserType)
            Dim strConstraints As String = ""
            Dim ds As New DataSet
            ' The session value is a key into AppSettings, not the connection string itself; if
            ' the session has no DBConnection entry, ToString on Nothing throws before the query
            ' runs.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_getModelConstraints", arrParams)
            If ds.Tables(0).Rows.Count > 0 Then
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    ' Each value is followed by a comma, so the string always ends in one stray
                    ' separator when any row was returned.
                    strConstraints = strConstraints + ds.Tables(0).Rows(i)(0).ToString() + ","
                Next
            End If
            ' Drops the trailing comma; with no rows the string stays empty and nothing is
            ' removed, so the method returns "".
            If strConstraints <> "" Then
                strConstraints = strConstraints.Remove(strConstraints.Length - 1, 1)
            End If
            Return strConstraints
        Catch ex As Exception
            Dim objClass As New fccException
            ' The error is recorded through fccException and then rethrown, so callers still
            ' receive the exception.
            objClass.GetErrorMessage(ex, " during update category description from clsCategoryMasterHandler ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Wraps each constraint from getModelConstraints in single quotes, turning "A,B" into
    ''' "'A','B'", a list that can be placed inside an SQL IN (...) clause such as listModelData's
    ''' model_code_in filter.
    ''' </summary>
    Public Function getModelConstraintsCond(ByVal strUserType As String) As String
        Try
            Dim strcond As String = ""
            Dim strSQLCond As String = ""
            ' A fresh handler instance is used only to reach getModelConstraints; no state is
            ' shared between instances.
            Dim objClsModel As New clsModelMasterHandler
            strcond = objClsModel.getModelConstraints(strUserType)
            ' Quotes already inside the values are stripped first so the re-quoting below cannot
            ' produce doubled or unbalanced quotes, e.g. "'A',B" becomes "A,B".
            strcond = strcond.Replace("'", "").ToString
            ' Split on an empty string yields one empty element, so with no constraints the loop
            ' still runs once and the result is "''", not an empty string.
            Dim str() As String = strcond.Split(","c)
            For val As Integer = 0 To str.Length - 1
                ' Each element is quoted and followed by a comma; for "A,B" this builds
                ' "'A','B',".
                strSQLCond = strSQLCond + "'" + str(val).ToString + "',"
            Next
            ' The loop always adds at least one item, so this check is always true and the final
            ' trailing comma is removed.
            If strSQLCond.Length > 0 Then
                strSQLCond = strSQLCond.Remove(strSQLCond.Length - 1, 1)
            End If
            Return strSQLCond
        Catch ex As Exception
            Dim objClass As New fccException
            objClass.GetErrorMessage(ex, " during update category description from clsCategoryMasterHandler ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one model through spr_Insert_tbl_mst_model, binding 21 parameters from the object,
    ''' including creation fields and brand code that UpdateData does not send.
    ''' </summary>
    Function InsertData(ByVal objDClass As clsModelMaster) As Boolean
        Dim packet As New Security.com.security.arch.AuthorizationManager
        Try
            ' The bound is the highest index, so (20) holds 21 parameters, indexes 0 to 20; adding
            ' a parameter means raising this bound.
            Dim arrParams(20) As SqlClient.SqlParameter
            arrParams(0) = New SqlClient.SqlParameter("@model_code", objDClass.model_code)
            arrParams(1) = New SqlClient.SqlParameter("@model_desc", objDClass.model_desc)
            arrParams(2) = New SqlClient.SqlParameter("@model_cross_sel", objDClass.model_cross_sel)
            arrParams(3) = New SqlClient.SqlParameter("@prmt_code", objDClass.prmt_code)
            arrParams(4) = New SqlClient.SqlParameter("@stk_code1", objDClass.stk_code1)
            arrParams(5) = New SqlClient.SqlParameter("@stk_code2", objDClass.stk_code2)
            arrParams(6) = New SqlClient.SqlParameter("@stk_code3", objDClass.stk_code3)
            arrParams(7) = New SqlClient.SqlParameter("@stk_code4", objDClass.stk_code4)
            arrParams(8) = New SqlClient.SqlParameter("@stk_code5", objDClass.stk_code5)
            arrParams(9) = New SqlClient.SqlParameter("@stk_code6", objDClass.stk_code6)
            arrParams(10) = New SqlClient.SqlParameter("@stk_code7", objDClass.stk_code7)
            arrParams(11) = New SqlClient.SqlParameter("@stk_code8", objDClass.stk_code8)
            arrParams(12) = New SqlClient.SqlParameter("@stk_code9", objDClass.stk_code9)
            arrParams(13) = New SqlClient.SqlParameter("@stk_code10", objDClass.stk_code10)
            arrParams(14) = New SqlClient.SqlParameter("@upd_by", objDClass.upd_by)
            arrParams(15) = New SqlClient.SqlParameter("@upd_dt", objDClass.upd_dt)
            arrParams(16) = New SqlClient.SqlParameter("@active", objDClass.active)
            arrParams(17) = New SqlClient.SqlParameter("@created_by", objDClass.created_by)
            arrParams(18) = New SqlClient.SqlParameter("@created_dt", objDClass.created_dt)
            arrParams(19) = New SqlClient.SqlParameter("@brand_code", objDClass.brand_code)
            arrParams(20) = New SqlClient.SqlParameter("@profamily", objDClass.profamily)

            ' ExecuteNonQuery returns the affected-row count reported by the procedure, or -1 if
            ' the procedure suppresses row counts.
            Dim intVal As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Insert_tbl_mst_model", arrParams)
            ' The Integer is converted to Boolean, so any non-zero count, including -1, returns
            ' True and only 0 returns False.
            If intVal Then
                Return True
            Else : Return False
            End If
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " :- Model Insertion "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Updates one model through spr_Update_tbl_mst_model with 18 parameters; unlike InsertData it
    ''' does not send created_by, created_dt or brand_code, so those are left to the procedure.
    ''' </summary>
    Function UpdateData(ByVal objDClass As clsModelMaster) As Boolean
        Try
            ' Upper bound 17 gives 18 slots, indexes 0 to 17, matching the assignments below.
            Dim arrParams(17) As SqlClient.SqlParameter
            arrParams(0) = New SqlClient.SqlParameter("@model_code", objDClass.model_code)
            arrParams(1) = New SqlClient.SqlParameter("@model_desc", objDClass.model_desc)
            arrParams(2) = New SqlClient.SqlParameter("@model_cross_sel", objDClass.model_cross_sel)
            arrParams(3) = New SqlClient.SqlParameter("@prmt_code", objDClass.prmt_code)
            arrParams(4) = New SqlClient.SqlParameter("@stk_code1", objDClass.stk_code1)
            arrParams(5) = New SqlClient.SqlParameter("@stk_code2", objDClass.stk_code2)
            arrParams(6) = New SqlClient.SqlParameter("@stk_code3", objDClass.stk_code3)
            arrParams(7) = New SqlClient.SqlParameter("@stk_code4", objDClass.stk_code4)
            arrParams(8) = New SqlClient.SqlParameter("@stk_code5", objDClass.stk_code5)
            arrParams(9) = New SqlClient.SqlParameter("@stk_code6", objDClass.stk_code6)
            arrParams(10) = New SqlClient.SqlParameter("@stk_code7", objDClass.stk_code7)
            arrParams(11) = New SqlClient.SqlParameter("@stk_code8", objDClass.stk_code8)
            arrParams(12) = New SqlClient.SqlParameter("@stk_code9", objDClass.stk_code9)
            arrParams(13) = New SqlClient.SqlParameter("@stk_code10", objDClass.stk_code10)
            arrParams(14) = New SqlClient.SqlParameter("@upd_by", objDClass.upd_by)
            arrParams(15) = New SqlClient.SqlParameter("@upd_dt", objDClass.upd_dt)
            arrParams(16) = New SqlClient.SqlParameter("@active", objDClass.active)
            arrParams(17) = New SqlClient.SqlParameter("@profamily", objDClass.profamily)
            Dim intVal As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Update_tbl_mst_model", arrParams)
            ' As in InsertData, a non-zero affected-row count (including -1) is True and 0 is
            ' False.
            If intVal Then
                Return True
            Else : Return False
            End If
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String
            strProc = " Model Updation "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    Function DeleteData(ByVal objDClass As clsModelMaster) As String
        Dim packet As New Security.com.security.arch.AuthorizationManager

        Try
            Dim arrParams(1) As SqlClient.SqlParameter
            arrParams(0) = New SqlClient.SqlParameter("@model_code", objDClass.model_code)
            ' The output parameter holds at most 10 characters; a longer message from the
            ' procedure is cut to that size.
            arrParams(1) = New SqlClient.SqlParameter("@message", SqlDbType.VarChar, 10)
            ' Direction must be set to Output before execution or the procedure's value is never
            ' copied back into the parameter.
            arrParams(1).Direction = ParameterDirection.Output

            Dim intVal As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Delete_tbl_mst_model", arrParams)
            ' The output value is read only after ExecuteNonQuery completes; if the procedure
            ' leaves it NULL, Value is DBNull and ToString yields "".
            Dim str As String = arrParams(1).Value.ToString()
            Return str
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " :- Model Deletion "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks up the model whose code is already set on objClassData and, when found, overwrites the
    ''' same object's fields with the stored row; returns True if at least one row matched and False
    ''' otherwise, leaving the object unchanged in that case.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsModelMaster) As Boolean
        Security.com.security.util.SecurityInfo.setMethodName("LoadData")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
        Dim pgManager As New Security.com.security.arch.AuthorizationManager

        Try
            ' The model code set on the passed object is the lookup key; a Nothing code is sent as
            ' an empty string below.
            Dim strProcName As String = objClassData.model_code
            Dim objStrBuild As New System.Text.StringBuilder
            Dim dtrDataReader As SqlClient.SqlDataReader
            Dim blnFound As Boolean = False
            Dim lstParams As New List(Of SqlClient.SqlParameter)
            ' Each ISNULL subquery turns a missing promotion or stock description into '', so the
            ' description columns never come back as DBNull and the String casts below cannot fail
            ' on them.
            objStrBuild.Append("SELECT MM.model_code,MM.model_desc,MM.model_cross_sel, MM.prmt_code,ISNULL((Select PM.prmt_desc from tbl_mst_promotion PM where MM.prmt_code=PM.prmt_code),'') prmt_desc, MM.stk_code1,ISNULL((Select SM.stk_desc from tbl_mst_stock SM where SM.stk_code=MM.stk_code1),'') stk_desc1, MM.stk_code2,ISNULL((Select SM.stk_desc from tbl_mst_stock SM where SM.stk_code=MM.stk_code2),'') stk_desc2, MM.stk_code3,ISNULL((Select SM.stk_desc from tbl_mst_stock SM where SM.stk_code=MM.stk_code3),'') stk_desc3, MM.stk_code4,ISNULL((Select SM.stk_desc from tbl_mst_stock SM where SM.stk_code=MM.stk_code4),'') stk_desc4, MM.stk_code5,ISNULL((Select SM.stk_desc from tbl_mst_stock SM where SM.stk_code=MM.stk_code5),'') stk_desc5, MM.stk_code6,ISNULL((Select SM.stk_desc from tbl_mst_stock SM where SM.stk_code=MM.stk_code6),'') stk_desc6, MM.stk_code7,ISNULL((Select SM.stk_desc from tbl_mst_stock SM where SM.stk_code=MM.stk_code7),'') stk_desc7, MM.stk_code8,ISNULL((Select SM.stk_desc from tbl_mst_stock SM where SM.stk_code=MM.stk_code8),'') stk_desc8, MM.stk_code9,ISNULL((Select SM.stk_desc from tbl_mst_stock SM where SM.stk_code=MM.stk_code9),'') stk_desc9, MM.stk_code10,ISNULL((Select SM.stk_desc from tbl_mst_stock SM where SM.stk_code=MM.stk_code10),'') stk_desc10, MM.upd_by,MM.upd_dt,MM.active FROM tbl_mst_model MM  WHERE model_code = @model_code")
            lstParams.Add(New SqlClient.SqlParameter("@model_code", If(strProcName, String.Empty)))
            ' In VB a Nothing string compares equal to "", so the active filter is added only when
            ' the caller set a non-empty value; with "Y" set and a stored value of "N" no row
            ' matches and the method returns False.
            If objClassData.active <> "" Then
                objStrBuild.Append(" AND active=@active")
                lstParams.Add(New SqlClient.SqlParameter("@active", objClassData.active))
            End If

            dtrDataReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, objStrBuild.ToString(), lstParams.ToArray())
            Try
            ' Each row read overwrites the same object, so if several rows matched, the last one
            ' wins; blnFound records that at least one was read.
            While dtrDataReader.Read()
                objClassData.model_code = CType(dtrDataReader("model_code"), String)
                objClassData.model_desc = CType(dtrDataReader("model_desc"), String)
                objClassData.model_cross_sel = dtrDataReader("model_cross_sel").ToString()
                ' The promotion code defaults to the string "-1" when the stored code is NULL;
                ' prmt_desc is then left as it was on the incoming object.
                objClassData.prmt_code = CType(-1, String)
                If Not IsDBNull(dtrDataReader("prmt_code")) Then
                    objClassData.prmt_code = CType(dtrDataReader("prmt_code"), String)
                    objClassData.prmt_desc = CType(dtrDataReader("prmt_desc"), String)
                End If
                ' CType on a DBNull throws InvalidCastException, so these stock code columns,
                ' along with model_code, model_desc, upd_by, upd_dt and active, must be non-NULL
                ' in the stored row; model_cross_sel uses ToString and tolerates NULL.
                objClassData.stk_code1 = CType(dtrDataReader("stk_code1"), String)
                objClassData.stk_code2 = CType(dtrDataReader("stk_code2"), String)
                objClassData.stk_code3 = CType(dtrDataReader("stk_code3"), String)
                objClassData.stk_code4 = CType(dtrDataReader("stk_code4"), String)
                objClassData.stk_code5 = CType(dtrDataReader("stk_code5"), String)
                objClassData.stk_code6 = CType(dtrDataReader("stk_code6"), String)
                objClassData.stk_code7 = CType(dtrDataReader("stk_code7"), String)
                objClassData.stk_code8 = CType(dtrDataReader("stk_code8"), String)
                objClassData.stk_code9 = CType(dtrDataReader("stk_code9"), String)
                objClassData.stk_code10 = CType(dtrDataReader("stk_code10"), String)
                objClassData.stk_desc1 = CType(dtrDataReader("stk_desc1"), String)
                objClassData.stk_desc2 = CType(dtrDataReader("stk_desc2"), String)
                objClassData.stk_desc3 = CType(dtrDataReader("stk_desc3"), String)
                objClassData.stk_desc4 = CType(dtrDataReader("stk_desc4"), String)
                objClassData.stk_desc5 = CType(dtrDataReader("stk_desc5"), String)
                objClassData.stk_desc6 = CType(dtrDataReader("stk_desc6"), String)
                objClassData.stk_desc7 = CType(dtrDataReader("stk_desc7"), String)
                objClassData.stk_desc8 = CType(dtrDataReader("stk_desc8"), String)
                objClassData.stk_desc9 = CType(dtrDataReader("stk_desc9"), String)
                objClassData.stk_desc10 = CType(dtrDataReader("stk_desc10"), String)
                objClassData.upd_by = CType(dtrDataReader("upd_by"), String)
                objClassData.upd_dt = CType(dtrDataReader("upd_dt"), Date)
                ' active is overwritten from the row, so after a successful load it reflects the
                ' stored value rather than the filter the caller supplied.
                objClassData.active = CType(dtrDataReader("active"), String)
                blnFound = True
            End While
            Finally
            ' The Finally closes the reader even if a cast above throws, so the connection behind
            ' it is released before the outer Catch rethrows.
            dtrDataReader.Close()
            End Try

            Return blnFound
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String
            strProc = " Loading Model Records "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of every row in tbl_mst_model with no filter.
    ''' </summary>
    Function listData() As DataSet
        Security.com.security.util.SecurityInfo.setMethodName("listData")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
        Dim pgManager As New Security.com.security.arch.AuthorizationManager

        Try
            Dim strSQLString As String
            strSQLString = "select * from tbl_mst_model"
            Dim dsData As DataSet
            dsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLString)
            Return dsData
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Listing Model Records "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a filtered model list from whichever of active, model_code, model_code_in and
    ''' model_code_not_in are set on the object; unset (Nothing or empty) fields add no condition,
    ''' so an empty object returns all models.
    ''' </summary>
    Public Function listModelData(ByRef objClassData As clsModelMaster) As DataSet
        Security.com.security.util.SecurityInfo.setMethodName("listModelData")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
        Try
            Dim objStrBuild As New System.Text.StringBuilder
            Dim lstParams As New List(Of SqlClient.SqlParameter)
            ' WHERE 1=1 lets every optional filter below be appended uniformly as " AND ...",
            ' whichever of them apply.
            objStrBuild.Append("SELECT model_code, model_desc, model_cross_sel, prmt_code, stk_code1, stk_code2, stk_code3,stk_code4, stk_code5, stk_code6, stk_code7, stk_code8, stk_code9, stk_code10, upd_by, upd_dt, active FROM tbl_mst_model WHERE 1=1 ")

            If objClassData.active <> String.Empty Then
                objStrBuild.Append(" AND Active=@active")
                lstParams.Add(New SqlClient.SqlParameter("@active", objClassData.active))
            End If
            If objClassData.model_code <> String.Empty Then
                objStrBuild.Append(" AND model_code =@model_code")
                lstParams.Add(New SqlClient.SqlParameter("@model_code", objClassData.model_code))
            End If
            If objClassData.model_code_in <> String.Empty Then
                ' model_code_in is inserted as raw SQL text, not as a parameter, so it must
                ' already be a complete quoted list such as "'A','B'", the form
                ' getModelConstraintsCond returns; its "''" result matches only an empty model
                ' code.
                objStrBuild.Append(" AND model_code IN (" + objClassData.model_code_in + ")")

            End If
            If objClassData.model_code_not_in <> String.Empty Then
                ' Same splicing as the IN filter: the value must be a ready-made quoted,
                ' comma-separated list.
                objStrBuild.Append(" AND model_code NOT IN (" + objClassData.model_code_not_in + ")")
            End If
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, objStrBuild.ToString(), lstParams.ToArray())
            Return ds

        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Listing Model Records Based on Filter "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns all columns of models whose active flag is 'Y'.
    ''' </summary>
    Function listDataActiveModel() As DataSet
        Try
            Dim strSQLString As String
            strSQLString = "select * from tbl_mst_model where active='Y'"
            Dim dsData As DataSet
            dsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLString)
            Return dsData
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Listing active model records "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists each model that has at least one active stock item with cat_code '02', returning the
    ''' model code twice, once under the model_desc alias.
    ''' </summary>
    Function listDataActiveModelSpares() As DataSet
        Try
            Dim strSQLString As String

            strSQLString = "select tbl_mst_model.model_code,tbl_mst_model.model_code model_desc from tbl_mst_stock inner join tbl_mst_model on tbl_mst_stock.model_code=tbl_mst_model.model_code"

            ' GROUP BY collapses the many stock rows per model into one row per model code,
            ' ordered by that code.
            strSQLString = strSQLString & " where cat_code='02' and tbl_mst_stock.active='Y' group by tbl_mst_model.model_code  order by tbl_mst_model.model_code"
            Dim dsData As DataSet
            dsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLString)
            Return dsData
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Listing active model records "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    Function listModelByBrand(ByVal brand As String) As DataSet
        Try
            Dim strSQLString As String
            strSQLString = "select model_code,model_desc from tbl_mst_model where brand_code=@brand_code and active='Y'  and Sales_Cn='Y' order by model_desc"
            Dim arrParams(0) As SqlClient.SqlParameter
            arrParams(0) = New SqlClient.SqlParameter("@brand_code", If(brand, String.Empty))
            Dim dsData As DataSet
            dsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLString, arrParams)
            Return dsData
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Listing model records "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns distinct model codes when type is "model" or distinct stock codes when type is
    ''' "stock", for active models joined to active stock with brand_code '00' and cat_code '00',
    ''' plus any caller-supplied condition.
    ''' </summary>
    Function listDataActiveModelNokia(ByVal type As String, ByVal where As String) As DataSet
        Try
            Dim strSQLString As String
            ' Only "model" and "stock" set the select list; any other type leaves strSQLString
            ' Nothing, so the statement starts at "from" and the database rejects it.
            If type = "model" Then
                strSQLString = "select  distinct m.model_code "
            ElseIf type = "stock" Then
                strSQLString = "select  distinct s.stk_code   "
            End If

            strSQLString = strSQLString & "from tbl_mst_model m "
            strSQLString = strSQLString & "inner join tbl_mst_stock s on s.model_code = m.model_code where m.active='Y' and s.active='Y' "
            strSQLString = strSQLString & "and brand_code ='00' and cat_code ='00'   "

            ' The where text is appended as raw SQL after the fixed conditions, so it must begin
            ' with "and" and end with a space, because "order by 1" is appended straight after it.
            If where <> "" Then
                strSQLString = strSQLString & where
            End If
            ' Ordering by 1 sorts on the single selected column, whether that is the model code or
            ' the stock code.
            strSQLString = strSQLString & "order by 1 "

            Dim dsData As DataSet
            dsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLString)
            Return dsData
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Listing active model records "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns code and description pairs of active models, a two-column shape suited to binding a
    ''' drop-down list.
    ''' </summary>
    Function listDataCombo() As DataSet
        Try
            Dim strSQLString As String
            strSQLString = "select model_code,model_desc from tbl_mst_model where active='Y'"
            Dim dsData As DataSet
            dsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLString)
            Return dsData
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Listing active model records "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists all models with their promotion description; the left join keeps models without a
    ''' matching promotion, whose prmt_desc is then NULL.
    ''' </summary>
    Function listDatawithprmtdesc() As DataSet
        Security.com.security.util.SecurityInfo.setMethodName("listDatawithprmtdesc")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
        Dim pgManager As New Security.com.security.arch.AuthorizationManager

        Try
            Dim strSQLString As String
            strSQLString = "select m.model_code,m.model_desc,m.model_cross_sel,p.prmt_desc,m.active from tbl_mst_model m left join tbl_mst_promotion p on p.prmt_code=m.prmt_code "
            Dim dsData As DataSet
            dsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLString)
            Return dsData
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Listing model records along with the promotional description "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over each model's cross-sell value and its ten stock codes with
    ''' descriptions; an empty sModelcode returns every model, otherwise only the given one.
    ''' </summary>
    Function ListDatawithStockDesc(Optional ByVal sModelcode As String = "") As SqlClient.SqlDataReader
        Security.com.security.util.SecurityInfo.setMethodName("ListDatawithStockDesc")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
        Dim pgManager As New Security.com.security.arch.AuthorizationManager

        Try
            Dim strSQLString As String = " SELECT M.model_cross_sel, M.stk_code1, S1.stk_desc AS stk_desc1, M.stk_code2, S2.stk_desc AS stk_desc2, M.stk_code3, S3.stk_desc as stk_desc3, "
            strSQLString += " M.stk_code4, S4.stk_desc as stk_desc4, M.stk_code5, S5.stk_desc as stk_desc5, M.stk_code6, S6.stk_desc as stk_desc6, "
            strSQLString += " M.stk_code7, S7.stk_desc as stk_desc7, M.stk_code8, S8.stk_desc as stk_desc8, M.stk_code9, S9.stk_desc as stk_desc9, "
            strSQLString += " M.stk_code10, S10.stk_desc as stk_desc10 "
            ' Each of the ten stock slots gets its own left join to tbl_mst_stock, so an empty or
            ' unknown stock code still returns the model row with a NULL description for that
            ' slot.
            strSQLString += " FROM tbl_mst_model M LEFT OUTER JOIN "
            strSQLString += " tbl_mst_stock S1 ON M.stk_code1 = S1.stk_code LEFT OUTER JOIN tbl_mst_stock S2 ON M.stk_code2 = S2.stk_code LEFT OUTER JOIN "
            strSQLString += " tbl_mst_stock S3 ON M.stk_code3 = S3.stk_code LEFT OUTER JOIN tbl_mst_stock S4 ON M.stk_code4 = S4.stk_code LEFT OUTER JOIN "
            strSQLString += " tbl_mst_stock S5 ON M.stk_code5 = S5.stk_code LEFT OUTER JOIN tbl_mst_stock S6 ON M.stk_code6 = S6.stk_code LEFT OUTER JOIN "
            strSQLString += " tbl_mst_stock S7 ON M.stk_code7 = S7.stk_code LEFT OUTER JOIN tbl_mst_stock S8 ON M.stk_code8 = S8.stk_code LEFT OUTER JOIN "
            strSQLString += " tbl_mst_stock S9 ON M.stk_code9 = S9.stk_code LEFT OUTER JOIN tbl_mst_stock S10 ON M.stk_code10 = S10.stk_code "
            Dim lstParams As New List(Of SqlClient.SqlParameter)
            If sModelcode <> "" Then
                strSQLString += " WHERE M.model_code = @model_code"
                lstParams.Add(New SqlClient.SqlParameter("@model_code", sModelcode))
            End If
            Dim dtrData As SqlClient.SqlDataReader
            ' The reader is returned still open; the caller owns it and must close it, as LoadData
            ' does in its Finally, or the underlying connection stays in use.
            dtrData = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLString, lstParams.ToArray())
            Return dtrData
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Listing model records along with the stock description "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists models with promotion descriptions, with NULL cross-sell and promotion text replaced
    ''' by '', narrowed by a caller-supplied SQL fragment.
    ''' </summary>
    Function SearchData(ByVal strSearch As String) As DataSet
        Security.com.security.util.SecurityInfo.setMethodName("SearchData")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
        Dim pgManager As New Security.com.security.arch.AuthorizationManager

        Try
            Dim strSQLString As String
            strSQLString = "select m.model_code,m.model_desc,Isnull(m.model_cross_sel,'') as model_cross_sel,Isnull(p.prmt_desc,'') as prmt_desc,m.active from tbl_mst_model m left join tbl_mst_promotion p on p.prmt_code=m.prmt_code"
            ' strSearch is appended directly after the join text, so it must begin with a space
            ' and a WHERE clause; Equals on a Nothing argument throws, so callers must pass ""
            ' rather than Nothing.
            If Not strSearch.Equals("") Then
                strSQLString = strSQLString + strSearch
            End If

            Dim dsData As DataSet
            dsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLString)
            Return dsData
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Searching for the model records "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Same as SearchData but the inner join to tbl_mst_stock keeps only models that have at least
    ''' one stock row.
    ''' </summary>
    Function SearchDataMobiles(ByVal strSearch As String) As DataSet
        Security.com.security.util.SecurityInfo.setMethodName("SearchData")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
        Dim pgManager As New Security.com.security.arch.AuthorizationManager

        Try
            Dim strSQLString As String
            ' DISTINCT collapses the repeated model rows that the stock join produces when a model
            ' has several stock items.
            strSQLString = "select distinct m.model_code,m.model_desc,Isnull(m.model_cross_sel,'') as model_cross_sel,Isnull(p.prmt_desc,'') as prmt_desc,m.active from tbl_mst_model m left join tbl_mst_promotion p on p.prmt_code=m.prmt_code inner join tbl_mst_stock s on m.model_code = s.model_code"
            If Not strSearch.Equals("") Then
                strSQLString = strSQLString + strSearch
            End If

            Dim dsData As DataSet
            dsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLString)
            Return dsData
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Searching for the model records "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts stock rows with the given code whose cat_code is not '00'; a result of 0 means the
    ''' code is absent or exists only under category '00'.
    ''' </summary>
    Function StockCodeCheck(ByVal StrStockCode As String) As Integer
        Security.com.security.util.SecurityInfo.setMethodName("StockCodeCheck")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")

        Try
            Dim iExpr1 As Integer
            ' Rows whose cat_code is NULL are not counted, because the comparison with '00' is
            ' unknown rather than true for them.
            Dim StrSql As String = "SELECT COUNT(stk_code)AS Expr1 FROM tbl_mst_stock WHERE cat_code <> '00' and stk_code = @stk_code"
            Dim arrParams(0) As SqlClient.SqlParameter
            arrParams(0) = New SqlClient.SqlParameter("@stk_code", If(StrStockCode, String.Empty))
            ' ExecuteScalar returns an Object that is converted to Integer here; COUNT always
            ' yields a number, so a missing code gives 0 rather than NULL.
            iExpr1 = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, StrSql, arrParams)
            Return CInt(iExpr1)
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Checking for the stock code "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct model codes present in tbl_ser_cct_ref, sorted by code, as the first
    ''' table of the result.
    ''' </summary>
    Function get_cct_model() As Data.DataTable
        Security.com.security.util.SecurityInfo.setMethodName("get_cct_model")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
        Dim strQry As String = "select distinct(model_code) from tbl_ser_cct_ref order by model_code"
        Dim dsCCT As DataSet
        ' This method has no Try block, so database errors reach the caller directly without being
        ' passed to fccException.
        dsCCT = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strQry)
        ' Assigning to the function name sets the return value; the table is returned when the
        ' method ends.
        get_cct_model = dsCCT.Tables(0)
    End Function

    ''' <summary>
    ''' Returns the description and code of every model of the given brand, active or not, ordered
    ''' by model code.
    ''' </summary>
    Function GetModelByBrand(ByVal StrBrand As String) As DataSet
        Security.com.security.util.SecurityInfo.setMethodName("ModelCodeCheck")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
        Dim packet As New Security.com.security.arch.AuthorizationManager

        Try
            Dim StrSql As String = "select model_desc,model_code from tbl_mst_model where brand_code=@brand_code order by model_code"
            Dim arrParams(0) As SqlClient.SqlParameter
            arrParams(0) = New SqlClient.SqlParameter("@brand_code", If(StrBrand, String.Empty))
            Dim dsval As DataSet
            dsval = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, StrSql, arrParams)
            Return dsval
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = "Error in GetModelByBrand"
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns each model of the given brand that has at least one stock item in the given
    ''' category, ordered by model code.
    ''' </summary>
    Function GetModelByBrandCat(ByVal StrBrand As String, ByVal StrCat As String) As DataSet
        Security.com.security.util.SecurityInfo.setMethodName("ModelCodeCheck")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
        Dim packet As New Security.com.security.arch.AuthorizationManager

        Try
            ' The inner join yields one row per matching stock item, and the GROUP BY on
            ' description and code folds them back into one row per model.
            Dim StrSql As String = "select model_desc,model.model_code from tbl_mst_model model inner join tbl_mst_stock stk on " + _
                "stk.model_code=model.model_code where brand_code=@brand_code" + _
                " and cat_code=@cat_code group by model_desc,model.model_code order by model.model_code "
            Dim arrParams(1) As SqlClient.SqlParameter
            arrParams(0) = New SqlClient.SqlParameter("@brand_code", If(StrBrand, String.Empty))
            arrParams(1) = New SqlClient.SqlParameter("@cat_code", If(StrCat, String.Empty))
            Dim dsval As DataSet
            dsval = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, StrSql, arrParams)
            Return dsval
        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = "Error in GetModelByBrand"
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts models stored under the given code; 0 means the code is free, and any positive value
    ''' means it already exists.
    ''' </summary>
    Function ModelCodeCheck(ByVal StrModelCode As String) As Integer
        Security.com.security.util.SecurityInfo.setMethodName("ModelCodeCheck")
        Security.com.security.util.SecurityInfo.setClsName("clsModelMasterHandler")
        Dim packet As New Security.com.security.arch.AuthorizationManager

        Try
            Dim iExpr1 As Integer
            Dim StrSql As String = "SELECT COUNT(model_code)AS Expr1 FROM tbl_mst_model WHERE model_code = @model_code"
            Dim arrParams(0) As SqlClient.SqlParameter
            arrParams(0) = New SqlClient.SqlParameter("@model_code", If(StrModelCode, String.Empty))
            ' As in StockCodeCheck, COUNT always returns a number, so an unknown code yields 0 and
            ' the conversion below cannot fail on NULL.
            iExpr1 = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, StrSql, arrParams)
            Return CInt(iExpr1)


        Catch ex As Exception
            Dim objClass As New fccException
            Dim strProc As String = " Checking for the stock code "
            objClass.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function


End Class
