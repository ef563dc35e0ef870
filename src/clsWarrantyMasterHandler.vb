' Reads and updates warranty records keyed by mobile serial number, along with related
' stock-on-hand rows, for a web application. All methods build their connection string the same
' way: the current HTTP session's "DBConnection" value names an appSettings key, so every call
' needs a live request with that session entry set. Lookups run parameterized SQL through
' SqlHelper. Depending on the method, the result is copied into a ByRef clsWarrantyMaster,
' returned as a DataSet or a count, or returned as an open SqlDataReader that the caller must read
' and close. Updates and the log insert call stored procedures and report success as a non-zero
' affected-row count.
Imports System.Text

Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Configuration
Imports System.Web
Imports Microsoft.ApplicationBlocks
Imports Security.com.security.arch

''' <summary>
''' Holds no fields, so one instance can serve any number of calls. Each call opens its own
''' connection through SqlHelper.
''' </summary>
Public Class clsWarrantyMasterHandler
    ''' <summary>
    ''' Runs once, before the class is first used, and records the class name with SecurityInfo.
    ''' Most methods set it again, together with their own method name, before querying.
    ''' </summary>
    Shared Sub New()
        Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")
    End Sub
    ''' <summary>
    ''' Finds the first warranty row for the object's serial that is not at a transit location,
    ''' optionally narrowed by stock code and model code, and overwrites the object's fields from
    ''' that row. Unlike LoadData, the location condition is the transit exclusion rather than the
    ''' caller's loc_code, and mobile type is not matched.
    ''' </summary>
    Public Function LoadDataAll(ByRef objClassData As clsWarrantyMaster) As Boolean
        Dim strModelType As String
        Dim strLoc As String
        Dim strStockCode As String
        Dim strMobileSlNo As String
        Dim strModelCode As String

        Try
            ' Inputs are uppercased here and the columns are wrapped in UPPER in the SQL, so
            ' matching ignores case whatever the column collation. For example, a serial typed
            ' "ab12" finds a row stored as "AB12".
            strMobileSlNo = UCase(objClassData.mobile_slno)
            strLoc = UCase(objClassData.loc_code)
            strStockCode = UCase(objClassData.stk_code)
            strModelCode = UCase(objClassData.model_code)
            strModelType = UCase(objClassData.mobile_type)

            ' Starts as False so that a query matching nothing returns False and leaves
            ' objClassData exactly as it was passed in.
            LoadDataAll = False
            Dim strBuilder As New StringBuilder
            Dim lstParams As New List(Of SqlParameter)

            Dim LdrReader As SqlDataReader

            ' Records the method name "LoadData", the same name that LoadData and LoadDataNew
            ' record.
            Security.com.security.util.SecurityInfo.setMethodName("LoadData")
            Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")
            strBuilder.Append("SELECT mobile_slno, loc_code, stk_code, model_code, mobile_type, fcc_set, void_wty, wty_start_dt, wty_end_dt, last_sal_inv_no, last_ser_inv_no, last_ser_ord_no, upd_by, upd_dt FROM tbl_gen_warranty WHERE ")
            strBuilder.Append(" UPPER(mobile_slno) = @mobile_slno")
            ' The serial condition is always present. When strMobileSlNo is Nothing an empty
            ' string is sent, so the filter is not dropped and only rows with an empty serial
            ' could match.
            lstParams.Add(New SqlParameter("@mobile_slno", If(strMobileSlNo, "")))
            ' Excludes rows whose location appears in tbl_mst_location with a name containing
            ' "transit" and loc_type 'S'.
            strBuilder.Append(" AND UPPER(loc_code) not in (select loc_code from tbl_mst_location where loc_name like '%transit%' and loc_type='S')")

            ' Optional filter: a blank or all-space stock code adds neither a condition nor a
            ' parameter, so the SQL text and the parameter list always stay in step.
            If Trim(strStockCode) <> "" Then
                strBuilder.Append(" AND UPPER(stk_code) = @stk_code")
                lstParams.Add(New SqlParameter("@stk_code", strStockCode))
            End If

            If Trim(strModelCode) <> "" Then  'Change for selection by serial
                strBuilder.Append(" AND UPPER(model_code) = @model_code")
                lstParams.Add(New SqlParameter("@model_code", strModelCode))
            End If

            Dim strSQLstmt As String
            strSQLstmt = strBuilder.ToString()
            ' SqlHelper opens a connection for this reader, and closing the reader at the end of
            ' the method releases it.
            LdrReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strBuilder.ToString(), lstParams.ToArray())

            ' Only the first row is used. If several rows match, for example one serial under two
            ' stock codes when no stock code was given, which row is read depends on the
            ' database's row order, because the query has no ORDER BY.
            If LdrReader.Read() Then
                objClassData.mobile_slno = LdrReader.Item("mobile_slno")
                objClassData.loc_code = LdrReader.Item("loc_code")
                objClassData.stk_code = LdrReader.Item("stk_code")
                objClassData.mobile_type = LdrReader.Item("mobile_type")
                objClassData.model_code = LdrReader.Item("model_code")
                objClassData.fcc_set = LdrReader.Item("fcc_set")
                objClassData.void_wty = LdrReader.Item("void_wty")
                ' The two warranty dates are checked for DBNull before conversion. A null date
                ' leaves the object's current value in place instead of overwriting it.
                If Not (IsDBNull(LdrReader.Item("wty_start_dt"))) And Not (IsNothing(LdrReader.Item("wty_start_dt"))) Then
                    objClassData.wty_start_dt = Convert.ToDateTime(LdrReader.Item("wty_start_dt"))
                End If
                If Not (IsDBNull(LdrReader.Item("wty_end_dt"))) And Not (IsNothing(LdrReader.Item("wty_end_dt"))) Then
                    objClassData.wty_end_dt = Convert.ToDateTime(LdrReader.Item("wty_end_dt"))
                End If
                objClassData.last_sal_inv_no = LdrReader.Item("last_sal_inv_no")
                objClassData.last_ser_inv_no = LdrReader.Item("last_ser_inv_no")
                objClassData.last_ser_ord_no = LdrReader.Item("last_ser_ord_no")
                objClassData.upd_by = LdrReader.Item("upd_by")
                objClassData.upd_dt = Convert.ToDateTime(LdrReader.Item("upd_dt"))
                LoadDataAll = True
            End If
            LdrReader.Close()
            strBuilder = Nothing
        Catch Exp As Exception
            ' Any failure, database or conversion, reaches the caller as the same exception
            ' object. Nothing is logged here, unlike most later methods, which call fccException
            ' first.
            Throw Exp
        End Try
    End Function
    Public Function LoadData(ByRef objClassData As clsWarrantyMaster) As Boolean
        Dim strModelType As String
        Dim strLoc As String
        Dim strStockCode As String
        Dim strMobileSlNo As String
        Dim strModelCode As String

        Try
            strMobileSlNo = UCase(objClassData.mobile_slno)
            strLoc = UCase(objClassData.loc_code)
            strStockCode = UCase(objClassData.stk_code)
            strModelCode = UCase(objClassData.model_code)
            strModelType = UCase(objClassData.mobile_type)

            LoadData = False
            Dim strBuilder As New StringBuilder
            Dim lstParams As New List(Of SqlParameter)

            Dim LdrReader As SqlDataReader

            Security.com.security.util.SecurityInfo.setMethodName("LoadData")
            Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")
            strBuilder.Append("SELECT mobile_slno, loc_code, stk_code, model_code, mobile_type, fcc_set, void_wty, wty_start_dt, wty_end_dt, last_sal_inv_no, last_ser_inv_no, last_ser_ord_no, upd_by, upd_dt FROM tbl_gen_warranty WHERE ")
            strBuilder.Append(" UPPER(mobile_slno) = @mobile_slno")
            lstParams.Add(New SqlParameter("@mobile_slno", If(strMobileSlNo, "")))

            ' Location is an optional equality filter here. In LoadDataAll and LoadDataNew its
            ' place is taken by the transit exclusion.
            If Trim(strLoc) <> "" Then  'Change for selection by serial
                strBuilder.Append(" AND UPPER(loc_code) = @loc_code")
                lstParams.Add(New SqlParameter("@loc_code", strLoc))
            End If

            If Trim(strStockCode) <> "" Then
                strBuilder.Append(" AND UPPER(stk_code) = @stk_code")
                lstParams.Add(New SqlParameter("@stk_code", strStockCode))
            End If

            If Trim(strModelCode) <> "" Then  'Change for selection by serial
                strBuilder.Append(" AND UPPER(model_code) = @model_code")
                lstParams.Add(New SqlParameter("@model_code", strModelCode))
            End If

            ' The mobile type filter is applied only in LoadData and LoadDataNew.
            If Trim(strModelType) <> "" Then
                strBuilder.Append(" AND UPPER(mobile_type) = @mobile_type")
                lstParams.Add(New SqlParameter("@mobile_type", strModelType))
            End If

            Dim strSQLstmt As String
            strSQLstmt = strBuilder.ToString()
            LdrReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strBuilder.ToString(), lstParams.ToArray())

            ' Returns True only when a row was read. The serial, location and other fields written
            ' back come from the database, so their case may differ from what the caller passed.
            If LdrReader.Read() Then
                objClassData.mobile_slno = LdrReader.Item("mobile_slno")
                objClassData.loc_code = LdrReader.Item("loc_code")
                objClassData.stk_code = LdrReader.Item("stk_code")
                objClassData.mobile_type = LdrReader.Item("mobile_type")
                objClassData.model_code = LdrReader.Item("model_code")
                objClassData.fcc_set = LdrReader.Item("fcc_set")
                objClassData.void_wty = LdrReader.Item("void_wty")
                If Not (IsDBNull(LdrReader.Item("wty_start_dt"))) And Not (IsNothing(LdrReader.Item("wty_start_dt"))) Then
                    objClassData.wty_start_dt = Convert.ToDateTime(LdrReader.Item("wty_start_dt"))
                End If
                If Not (IsDBNull(LdrReader.Item("wty_end_dt"))) And Not (IsNothing(LdrReader.Item("wty_end_dt"))) Then
                    objClassData.wty_end_dt = Convert.ToDateTime(LdrReader.Item("wty_end_dt"))
                End If
                objClassData.last_sal_inv_no = LdrReader.Item("last_sal_inv_no")
                objClassData.last_ser_inv_no = LdrReader.Item("last_ser_inv_no")
                objClassData.last_ser_ord_no = LdrReader.Item("last_ser_ord_no")
                objClassData.upd_by = LdrReader.Item("upd_by")
                objClassData.upd_dt = Convert.ToDateTime(LdrReader.Item("upd_dt"))
                LoadData = True
            End If
            LdrReader.Close()
            strBuilder = Nothing
        Catch Exp As Exception
            Throw Exp
        End Try
    End Function
    'ADDED ON 10TH OCT 2013---------------
    Public Function LoadDataNew(ByRef objClassData As clsWarrantyMaster) As Boolean
        ' LoadDataNew combines LoadDataAll's transit exclusion with LoadData's mobile-type filter.
        ' The input's loc_code is not matched, and the result is the same first-row copy and
        ' True/False return as the other two Load methods.
        Dim strModelType As String
        Dim strLoc As String
        Dim strStockCode As String
        Dim strMobileSlNo As String
        Dim strModelCode As String

        Try
            strMobileSlNo = UCase(objClassData.mobile_slno)
            strLoc = UCase(objClassData.loc_code)
            strStockCode = UCase(objClassData.stk_code)
            strModelCode = UCase(objClassData.model_code)
            strModelType = UCase(objClassData.mobile_type)

            LoadDataNew = False
            Dim strBuilder As New StringBuilder
            Dim lstParams As New List(Of SqlParameter)

            Dim LdrReader As SqlDataReader

            Security.com.security.util.SecurityInfo.setMethodName("LoadData")
            Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")
            strBuilder.Append("SELECT mobile_slno, loc_code, stk_code, model_code, mobile_type, fcc_set, void_wty, wty_start_dt, wty_end_dt, last_sal_inv_no, last_ser_inv_no, last_ser_ord_no, upd_by, upd_dt FROM tbl_gen_warranty WHERE ")
            strBuilder.Append(" UPPER(mobile_slno) = @mobile_slno")
            lstParams.Add(New SqlParameter("@mobile_slno", If(strMobileSlNo, "")))
            ' Rows at a location whose name contains "transit" and whose loc_type is 'S' are
            ' skipped, as in LoadDataAll.
            strBuilder.Append(" AND UPPER(loc_code) not in (select loc_code from tbl_mst_location where loc_name like '%transit%' and loc_type='S')")

            If Trim(strStockCode) <> "" Then
                strBuilder.Append(" AND UPPER(stk_code) = @stk_code")
                lstParams.Add(New SqlParameter("@stk_code", strStockCode))
            End If

            If Trim(strModelCode) <> "" Then  'Change for selection by serial
                strBuilder.Append(" AND UPPER(model_code) = @model_code")
                lstParams.Add(New SqlParameter("@model_code", strModelCode))
            End If

            ' This optional mobile-type condition is what distinguishes LoadDataNew from
            ' LoadDataAll. A blank mobile_type makes the two queries identical.
            If Trim(strModelType) <> "" Then
                strBuilder.Append(" AND UPPER(mobile_type) = @mobile_type")
                lstParams.Add(New SqlParameter("@mobile_type", strModelType))
            End If

            Dim strSQLstmt As String
            strSQLstmt = strBuilder.ToString()
            LdrReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strBuilder.ToString(), lstParams.ToArray())

            ' Returns True only when at least one row matched. Only the first row is copied into
            ' objClassData.
            If LdrReader.Read() Then
                objClassData.mobile_slno = LdrReader.Item("mobile_slno")
                objClassData.loc_code = LdrReader.Item("loc_code")
                objClassData.stk_code = LdrReader.Item("stk_code")
                objClassData.mobile_type = LdrReader.Item("mobile_type")
                objClassData.model_code = LdrReader.Item("model_code")
                objClassData.fcc_set = LdrReader.Item("fcc_set")
                objClassData.void_wty = LdrReader.Item("void_wty")
                If Not (IsDBNull(LdrReader.Item("wty_start_dt"))) And Not (IsNothing(LdrReader.Item("wty_start_dt"))) Then
                    objClassData.wty_start_dt = Convert.ToDateTime(LdrReader.Item("wty_start_dt"))
                End If
                If Not (IsDBNull(LdrReader.Item("wty_end_dt"))) And Not (IsNothing(LdrReader.Item("wty_end_dt"))) Then
                    objClassData.wty_end_dt = Convert.ToDateTime(LdrReader.Item("wty_end_dt"))
                End If
                objClassData.last_sal_inv_no = LdrReader.Item("last_sal_inv_no")
                objClassData.last_ser_inv_no = LdrReader.Item("last_ser_inv_no")
                objClassData.last_ser_ord_no = LdrReader.Item("last_ser_ord_no")
                objClassData.upd_by = LdrReader.Item("upd_by")
                objClassData.upd_dt = Convert.ToDateTime(LdrReader.Item("upd_dt"))
                LoadDataNew = True
            End If
            LdrReader.Close()
            strBuilder = Nothing
        Catch Exp As Exception
            Throw Exp
        End Try
    End Function
    'END---------------
    'Add on 6th jun 05
    Public Function ListData(ByRef objClassData As clsStockOnHandMaster, Optional ByVal FromDate As String = "", Optional ByVal ToDate As String = "") As DataSet
        ' ListData queries tbl_gen_stock_on_hand, not the warranty table. It uses the loc_code,
        ' stk_code and mobile_type of a clsStockOnHandMaster as optional filters, plus an optional
        ' update-date range, and returns every matching row in a DataSet. There is no Try block,
        ' so errors reach the caller without passing through fccException.
        Dim strStockNo As String
        Dim strMobileType As String
        Dim strLoc As String

        strLoc = UCase(objClassData.loc_code)
        strStockNo = UCase(objClassData.stk_code)
        strMobileType = UCase(objClassData.mobile_type)

        Security.com.security.util.SecurityInfo.setMethodName("ListData")
        Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")
        Dim strBuilder As New StringBuilder
        Dim lstParams As New List(Of SqlParameter)
        Dim dsData As DataSet
        ' WHERE 1=1 lets each optional filter below begin with AND, whichever ones apply. With no
        ' filters at all, the whole table is returned.
        strBuilder.Append("SELECT loc_code, stk_code, mobile_type, qty, upd_dt FROM tbl_gen_stock_on_hand WHERE 1=1")

        If Trim(strLoc) <> "" Then
            strBuilder.Append(" AND UPPER(loc_code) = @loc_code")
            lstParams.Add(New SqlParameter("@loc_code", strLoc))
        End If

        If Trim(strStockNo) <> "" Then
            strBuilder.Append(" AND UPPER(stk_code) = @stk_code")
            lstParams.Add(New SqlParameter("@stk_code", strStockNo))
        End If

        If Trim(strMobileType) <> "" Then
            strBuilder.Append(" AND UPPER(mobile_type) = @mobile_type")
            lstParams.Add(New SqlParameter("@mobile_type", strMobileType))
        End If

        ' With both dates, upd_dt is converted to dd/mm/yyyy text and back (style 103) to strip
        ' its time, then compared inclusively, so a row updated late on the ToDate day still falls
        ' inside the range. A string SQL Server cannot read with style 103 makes the query fail.
        If Trim(FromDate) <> "" And Trim(ToDate) <> "" Then
            ' FromDate and ToDate are dd/mm/yyyy strings.
            strBuilder.Append(" AND (CONVERT(DATETIME,CONVERT(VARCHAR(10),upd_dt,103),103) BETWEEN CONVERT(DATETIME,@FromDate,103) AND CONVERT(DATETIME,@ToDate,103))")
            lstParams.Add(New SqlParameter("@FromDate", FromDate))
            lstParams.Add(New SqlParameter("@ToDate", ToDate))
        ElseIf Trim(FromDate) <> "" Then
            ' With only FromDate, the comparison is on the dd/mm/yyyy text of upd_dt, so BETWEEN x
            ' AND x is an exact text match that selects that single day. The parameter must use
            ' the same zero-padded form; for example, a day written without its leading zero
            ' matches nothing.
            strBuilder.Append(" AND (CONVERT(VARCHAR(10),upd_dt,103) BETWEEN @FromDate AND @FromDate)")
            lstParams.Add(New SqlParameter("@FromDate", FromDate))
        ElseIf Trim(ToDate) <> "" Then
            ' With only ToDate, the same single-day text match is made against ToDate.
            strBuilder.Append(" AND (CONVERT(VARCHAR(10),upd_dt,103) BETWEEN @ToDate AND @ToDate)")
            lstParams.Add(New SqlParameter("@ToDate", ToDate))
        End If

        ' ExecuteDataset fills a disconnected DataSet, so no connection stays open once this
        ' returns.
        dsData = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strBuilder.ToString(), lstParams.ToArray())

        Return dsData
    End Function
    'Added to update warranty period
    Public Function UpdateGenWarranty(ByVal strNewValues As String, ByVal strSrlNo As String) As Boolean
        ' UpdateGenWarranty passes the caller-built strNewValues and the serial to
        ' spr_Update_tbl_gen_war_update. The text of strNewValues is handed over unchanged, so its
        ' format is whatever that procedure expects.
        Try
            Dim sqlParam(1) As SqlParameter

            sqlParam(0) = New SqlParameter("@sqlsrt", strNewValues)
            sqlParam(1) = New SqlParameter("@strSrlNo", strSrlNo)

            Dim retVal As Int32

            retVal = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_gen_war_update", sqlParam)

            ' ExecuteNonQuery returns the affected-row count, and zero gives False. Any other
            ' value gives True, including -1, which ADO.NET reports when the procedure turns row
            ' counts off.
            If retVal = 0 Then
                Return False
            Else
                Return True
            End If
        Catch Exp As Exception
            ' On failure, the exception and a description are passed to
            ' fccException.GetErrorMessage, and then the original exception is rethrown, so
            ' callers still see the database error. Most methods below follow this same path with
            ' their own description.
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Updation of general warranty "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    ''' <summary>
    ''' Counts tbl_mst_stock rows with exactly this stock code and a cat_code of '00' or '01'.
    ''' Callers get 0 when the code is unknown or in another category. The result is a count, so
    ''' existence checks should compare it with zero.
    ''' </summary>
    Public Function checkStkCodeMobilesOnly(ByVal strStkCode As String) As Integer
        Security.com.security.util.SecurityInfo.setMethodName("checkStkCodeMobilesOnly")
        Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")

        Try

            Dim strSQL As String
            strSQL = "SELECT COUNT(stk_code) FROM tbl_mst_stock WHERE (cat_code='00' or cat_code = '01') and stk_code =@stk_code"

            Dim intCount As Integer
            ' ExecuteScalar returns an Object holding the COUNT, which VB converts to Integer on
            ' assignment. COUNT without GROUP BY always yields one row, so the value is never
            ' Nothing.
            intCount = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@stk_code", If(strStkCode, "")))
            Return intCount

        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Checking for mobile type stock code if exists "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp

        End Try

    End Function
    ''' <summary>
    ''' Counts stock-on-hand rows for a stock code, across all locations when strLocCode is empty,
    ''' or at one location otherwise. Example: a code with two rows at one location and one at
    ''' another returns 3 with no location, and 2 when given the first location.
    ''' </summary>
    Public Function checkStkCodeInLocOrNot(ByVal strStkCode As String, ByVal strLocCode As String) As Integer
        Security.com.security.util.SecurityInfo.setMethodName("checkStkCodeInLocOrNot")
        Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")

        Dim objAuthorizationManager As New AuthorizationManager

        Try

            Dim strSQL As String
            Dim lstParams As New List(Of SqlParameter)
            strSQL = "SELECT COUNT(stk_code) FROM tbl_gen_stock_on_hand WHERE stk_code=@stk_code"
            lstParams.Add(New SqlParameter("@stk_code", If(strStkCode, "")))
            ' In VB a Nothing string compares equal to "", so a missing location also searches
            ' every location. The comparisons here are not wrapped in UPPER, so case handling
            ' follows the columns' collation.
            If strLocCode <> "" Then
                strSQL = strSQL & " and loc_code=@loc_code"
                lstParams.Add(New SqlParameter("@loc_code", strLocCode))
            End If

            Dim intCount As Integer
            intCount = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, lstParams.ToArray())
            Return intCount

        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Checking if stock exists at particular location or not "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    ''' <summary>
    ''' Counts warranty rows for this serial whose location, looked up in tbl_mst_location, has
    ''' loc_type 'G'. If a row's location has no entry in that table, the subquery yields NULL and
    ''' the row is not counted.
    ''' </summary>
    Public Function checkMobSerialNo(ByVal strSrlNo As String) As Integer
        Security.com.security.util.SecurityInfo.setMethodName("checkMobSerialNo")
        Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")

        Dim objAuthorizationManager As New AuthorizationManager

        Try

            Dim strSQL As String
            strSQL = "SELECT COUNT(WG.mobile_slno) FROM tbl_gen_warranty WG WHERE (select loc_type from tbl_mst_location LOC where LOC.loc_code = WG.loc_code)='G' and WG.mobile_slno=@mobile_slno"

            Dim intCount As Integer
            intCount = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@mobile_slno", If(strSrlNo, "")))
            Return intCount

        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " checking if a mobile serial number exists or not "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    'Change for selection by Serial
    Public Function CheckSlNo(ByVal strSlNo As String, Optional ByVal Clause As String = "") As Integer
        ' CheckSlNo counts warranty rows with exactly this serial, optionally narrowed by Clause.
        Security.com.security.util.SecurityInfo.setMethodName("CheckSlNo")
        Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")
        Dim objAuthorizationManager As New AuthorizationManager
        Dim strSQL As String
        Try
            strSQL = "SELECT COUNT(mobile_slno) FROM tbl_gen_warranty WHERE mobile_slno = @mobile_slno "
            ' Clause is appended to the SQL text unchanged, after the serial condition, which ends
            ' in a space. It must supply its own connector, as in "AND loc_code IS NOT NULL", and
            ' can refer only to @mobile_slno, since no other parameter is sent.
            If Clause <> "" Then
                strSQL = strSQL & Clause
            End If
            Dim intCount As Integer
            intCount = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@mobile_slno", If(strSlNo, "")))
            Return intCount
        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " :- Checking Mobile Serial No. exist or not "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader over the warranty rows for one serial. Rows are joined to
    ''' tbl_mst_stock for sel_price and stk_desc, the location name is looked up, and dates are
    ''' formatted as dd/mm/yyyy text (style 103). The caller must close the reader to release its
    ''' connection.
    ''' </summary>
    Public Function ListSlnoInfo(ByVal userCode As String, ByVal rolename As String, ByVal strSrlNo As String) As SqlDataReader
        Try
            Dim strSQL As String
            strSQL = " SELECT mobile_slno,customs_info,WG.stk_code,WG.model_code,mobile_type,fcc_set,void_wty,STK.sel_price " + _
                    ",ISNULL((SELECT loc_name FROM tbl_mst_location LOC WHERE LOC.loc_code=WG.loc_code),'') as loc_name " + _
                    ",loc_code ,last_sal_inv_no,last_ser_inv_no,last_ser_ord_no, " + _
                    "CONVERT(varchar(10),wty_start_dt,103) wty_start_dt,CONVERT(varchar(10),wty_end_dt,103) wty_end_dt,last_sal_inv_no,last_ser_inv_no,last_ser_ord_no,WG.upd_by,CONVERT(VARCHAR(10),WG.upd_dt,103) AS upd_dt,stk_desc " +
                    " FROM tbl_gen_warranty WG , tbl_mst_stock STK "

            ' The inner join is written in the WHERE clause, so a serial whose stock code has no
            ' tbl_mst_stock row returns nothing. The serial match is exact here, not uppercased as
            ' in the Load methods.
            strSQL = strSQL & " WHERE WG.stk_code=STK.stk_code AND mobile_slno = @mobile_slno "

            ' The last invoice and order number columns appear twice in the select list; reading
            ' them by name returns the first occurrence.
            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@mobile_slno", If(strSrlNo, "")))

        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Listing records for mobile device "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    ''' <summary>
    ''' Runs the same statement as ListSlnoInfo with the same parameter, so both return identical
    ''' columns and rows. A change to one query does not carry over to the other.
    ''' </summary>
    Public Function ListSlnoInfo2008(ByVal userCode As String, ByVal rolename As String, ByVal strSrlNo As String) As SqlDataReader
        Try

            Dim strSQL As String
            strSQL = " SELECT mobile_slno,customs_info,WG.stk_code,WG.model_code,mobile_type,fcc_set,void_wty,STK.sel_price " + _
                    ",ISNULL((SELECT loc_name FROM tbl_mst_location LOC WHERE LOC.loc_code=WG.loc_code),'') as loc_name " + _
                    ",loc_code ,last_sal_inv_no,last_ser_inv_no,last_ser_ord_no, " + _
                    "CONVERT(varchar(10),wty_start_dt,103) wty_start_dt,CONVERT(varchar(10),wty_end_dt,103) wty_end_dt,last_sal_inv_no,last_ser_inv_no,last_ser_ord_no,WG.upd_by,CONVERT(VARCHAR(10),WG.upd_dt,103) AS upd_dt,stk_desc " +
                    " FROM tbl_gen_warranty WG , tbl_mst_stock STK "

            strSQL = strSQL & " WHERE WG.stk_code=STK.stk_code AND mobile_slno = @mobile_slno "

            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@mobile_slno", If(strSrlNo, "")))

        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Listing records for mobile device "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    ''' <summary>
    ''' Works like ListSlnoInfo but uses explicit joins and adds price from tbl_sal_invoice_det
    ''' through a left join. A serial with no invoice line gets price 0. A serial with several
    ''' invoice lines returns one row per line, and a caller reading only the first row sees one of
    ''' them in no fixed order.
    ''' </summary>
    Public Function ListSlnoInfoSale(ByVal userCode As String, ByVal rolename As String, ByVal strSrlNo As String) As SqlDataReader

        Try

            Dim strSQL As String
            strSQL = " SELECT WG.mobile_slno,customs_info,WG.stk_code,WG.model_code,mobile_type,fcc_set,void_wty,STK.sel_price " + _
                    ",isnull(det.price,0) price " + _
                    ",ISNULL((SELECT loc_name FROM tbl_mst_location LOC WHERE LOC.loc_code=WG.loc_code),'') as loc_name " + _
                    ",loc_code ,last_sal_inv_no,last_ser_inv_no,last_ser_ord_no, " + _
                    "CONVERT(varchar(10),wty_start_dt,103) wty_start_dt,CONVERT(varchar(10),wty_end_dt,103) wty_end_dt,last_sal_inv_no,last_ser_inv_no,last_ser_ord_no,WG.upd_by,CONVERT(VARCHAR(10),WG.upd_dt,103) AS upd_dt,stk_desc " +
                    " FROM tbl_gen_warranty WG inner join tbl_mst_stock STK on (WG.stk_code = STK.stk_code)" + _
                    " left outer join tbl_sal_invoice_det det on (det.mobile_slno = WG.mobile_slno) "

            strSQL = strSQL & " WHERE WG.mobile_slno = @mobile_slno "

            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@mobile_slno", If(strSrlNo, "")))

        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Listing records for mobile device "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    'Extension of function to obtain various mobile characterstics in the sale porder
    Public Function ListSlnoInfoSaleExtended(ByVal strSrlNo As String, ByVal locCode As String) As SqlDataReader
        ' ListSlnoInfoSaleExtended returns the serial's warranty and stock details, the receipt
        ' transaction date from the stock receipt tables, and a price chosen by the given
        ' location's price group.
        Try
            Dim strSQL As String
            ' strSQL starts as Nothing. VB string concatenation treats Nothing as an empty string,
            ' so this first += yields a single space.
            strSQL += " "
            strSQL += " SELECT"
            strSQL += " WG.mobile_slno,customs_info,WG.stk_code,WG.model_code,mobile_type,fcc_set,void_wty,STK.sel_price ,"
            strSQL += " ISNULL((SELECT loc_name FROM tbl_mst_location LOC WHERE LOC.loc_code=WG.loc_code),'') as loc_name ,"
            strSQL += " WG.loc_code ,last_sal_inv_no,last_ser_inv_no,last_ser_ord_no, "
            strSQL += " CONVERT(varchar(10),wty_start_dt,103) wty_start_dt,"
            strSQL += " CONVERT(varchar(10),wty_end_dt,103) wty_end_dt,"
            strSQL += " last_sal_inv_no,last_ser_inv_no,last_ser_ord_no,WG.upd_by,"
            strSQL += " CONVERT(VARCHAR(10),WG.upd_dt,103) AS upd_dt,"
            strSQL += " stk_desc ,"
            strSQL += " isnull(tbl_str_receipt_hdr.trn_dt,'') trn_dt,"
            ' Price rule: a mobile_type other than 'SL' gives 0. For 'SL', the price_group of
            ' locCode picks the column: '1' gives sel_price, '2' gives shw_price2, '3' gives
            ' shw_price3, and anything else gives 0. A NULL mobile_type makes the != test unknown,
            ' so it also goes to the price-group branch.
            strSQL += " (case when mobile_type!='SL' "
            strSQL += "       then 0 "
            strSQL += "       else"
            ' If locCode has no row in tbl_mst_location, the subquery yields NULL, which matches
            ' no WHEN, so the price is 0. The vbTab characters only indent the SQL text.
            strSQL += " " & vbTab & vbTab & "(case (select price_group from tbl_mst_location where loc_code=@locCode )"
            strSQL += " " & vbTab & vbTab & vbTab & " when '1' then sel_price"
            strSQL += " " & vbTab & vbTab & vbTab & " when '2' then shw_price2"
            strSQL += " " & vbTab & vbTab & vbTab & " when '3' then shw_price3"
            strSQL += " " & vbTab & vbTab & vbTab & " else 0"
            strSQL += " " & vbTab & vbTab & vbTab & " end) "
            strSQL += " " & vbTab & "  end) as price "
            strSQL += " FROM tbl_gen_warranty WG inner Join tbl_mst_stock STK "
            strSQL += " on WG.stk_code=STK.stk_code"
            ' Left joins keep the serial even when it has no receipt, and trn_dt then comes from
            ' the ISNULL fallback. A serial on several receipt lines returns one row per line.
            strSQL += " left Join tbl_str_receipt_det"
            strSQL += " on WG.mobile_slno=tbl_str_receipt_det.mobile_slno"
            strSQL += " left Join tbl_str_receipt_hdr on tbl_str_receipt_det.rec_no=tbl_str_receipt_hdr.rec_no"
            strSQL = strSQL & " WHERE WG.mobile_slno = @mobile_slno "
            ' Parameters are bound by name, so their order in this call does not matter. A Nothing
            ' locCode or serial is sent as an empty string.
            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@locCode", If(locCode, "")), New SqlParameter("@mobile_slno", If(strSrlNo, "")))
        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Listing records for mobile device "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader over warranty rows with location names and dd/mm/yyyy dates. With the
    ''' default empty serial there is no WHERE clause, so every warranty row is returned. The caller
    ''' must close the reader.
    ''' </summary>
    Public Function ListDataForUpDate(Optional ByVal strSrlNo As String = "") As SqlDataReader
        Security.com.security.util.SecurityInfo.setMethodName("ListDataForUpDate")
        Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")

        Try

            Dim strSQL As String
            Dim lstParams As New List(Of SqlParameter)
            strSQL = " SELECT mobile_slno,stk_code,model_code,mobile_type,fcc_set,void_wty,ISNULL((SELECT loc_name FROM tbl_mst_location LOC WHERE LOC.loc_code=WG.loc_code),'') as loc_name ,loc_code ,last_sal_inv_no,last_ser_inv_no,last_ser_ord_no, convert(varchar(10),wty_start_dt,103) wty_start_dt,convert(varchar(10),wty_end_dt,103) wty_end_dt,last_sal_inv_no,last_ser_inv_no,last_ser_ord_no,upd_by,CONVERT(VARCHAR(10),upd_dt,103) AS upd_dt FROM tbl_gen_warranty WG "
            ' A Nothing serial also compares equal to "" here, so it too lists every row, with an
            ' empty parameter list.
            If strSrlNo <> "" Then
                strSQL = strSQL & " WHERE mobile_slno = @mobile_slno"
                lstParams.Add(New SqlParameter("@mobile_slno", strSrlNo))
            End If
            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, lstParams.ToArray())

        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Listing records for warranty updation "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp

        End Try
    End Function
    Public Function InsertWarrantyLog(ByVal strNewValues As String) As Boolean
        Dim objAuthorizationManager As New AuthorizationManager
        Try

            Dim sqlParam As SqlParameter
            sqlParam = New SqlParameter("@sqlsrt", strNewValues)

            Dim retVal As Int32
            retVal = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_gen_warranty_log", sqlParam)

            If retVal = 0 Then
                Return False
            Else
                Return True
            End If
        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Warraanty Log insertion "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    ''' <summary>
    ''' Returns the qty of the stock-on-hand row that matches stock code, location and mobile type
    ''' exactly. With no matching row, ExecuteScalar returns Nothing, which converts to 0, so "no
    ''' row" and "quantity zero" look the same. checkStkOnHandRecords tells the two apart.
    ''' </summary>
    Public Function checkQuantity(ByVal strStkCode As String, ByVal strLocCode As String, ByVal strMobileType As String) As Integer
        Security.com.security.util.SecurityInfo.setMethodName("checkQuantity")
        Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")
        Dim strSQL As String
        Dim intCount As Integer
        Try
            strSQL = "SELECT qty FROM tbl_gen_stock_on_hand where stk_code=@stk_code and loc_code= @loc_code and mobile_type=@mobile_type"
            intCount = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@stk_code", If(strStkCode, "")), New SqlParameter("@loc_code", If(strLocCode, "")), New SqlParameter("@mobile_type", If(strMobileType, "")))
            Return intCount

        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Checking for the number of stock on hand "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    Public Function UpdateStockOnHand(ByVal stkCodeOld As String, ByVal stkCodeNew As String, ByVal locCode As String, ByVal flag As Integer, ByVal strUserName As String) As Boolean
        Dim objAuthorizationManager As New AuthorizationManager
        Try
            Dim sqlparam(4) As SqlParameter
            sqlparam(0) = New SqlParameter("@stkCodeOld1", stkCodeOld)
            sqlparam(1) = New SqlParameter("@stkCodeNew1", stkCodeNew)
            sqlparam(2) = New SqlParameter("@locCode1", locCode)
            sqlparam(3) = New SqlParameter("@flag1", flag)
            sqlparam(4) = New SqlParameter("@username", strUserName)
            Dim retVal As Int32

            retVal = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_stock_on_hand_by_warranty_update", sqlparam)
            ' True for any non-zero affected-row count, as in UpdateGenWarranty.
            If retVal = 0 Then
                Return False
            Else
                Return True
            End If
        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Stock On hand Updation  "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as UpdateStockOnHand but also passes old and new mobile types, and
    ''' calls spr_Update_stock_on_hand_stolen_rec. Here the parameter names have no trailing 1. What
    ''' flag selects is decided inside the procedure.
    ''' </summary>
    Public Function UpdateStockOnHandForMobType(ByVal stkCodeOld As String, ByVal stkCodeNew As String, ByVal locCode As String, ByVal flag As Integer, ByVal mobTypeOld As String, ByVal mobTypeNew As String, ByVal strUserName As String) As Boolean
        Try
            Dim sqlparam(6) As SqlParameter
            sqlparam(0) = New SqlParameter("@stkCodeOld", stkCodeOld)
            sqlparam(1) = New SqlParameter("@stkCodeNew", stkCodeNew)
            sqlparam(2) = New SqlParameter("@mobTypeOld", mobTypeOld)
            sqlparam(3) = New SqlParameter("@mobTypeNew", mobTypeNew)
            sqlparam(4) = New SqlParameter("@locCode", locCode)
            sqlparam(5) = New SqlParameter("@flag", flag)
            sqlparam(6) = New SqlParameter("@username", strUserName)
            Dim retVal As Int32

            retVal = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_stock_on_hand_stolen_rec", sqlparam)
            If retVal = 0 Then
                Return False
            Else
                Return True
            End If
        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Stock on hand updation for mobile type "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function
    ''' <summary>
    ''' Counts stock-on-hand rows for the exact stock code, location and mobile type. DISTINCT
    ''' applies to the single count value, so the result is just the row count, and 0 means no row
    ''' exists.
    ''' </summary>
    Public Function checkStkOnHandRecords(ByVal strStkCode As String, ByVal strLocCode As String, ByVal strMobileType As String) As Integer
        Security.com.security.util.SecurityInfo.setMethodName("checkStkOnHandRecords")
        Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")
        Dim strSQL As String
        Dim intCount As Integer
        Try
            strSQL = "SELECT distinct count(*) FROM tbl_gen_stock_on_hand where stk_code=@stk_code and loc_code= @loc_code and mobile_type=@mobile_type"
            intCount = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@stk_code", If(strStkCode, "")), New SqlParameter("@loc_code", If(strLocCode, "")), New SqlParameter("@mobile_type", If(strMobileType, "")))
            Return intCount
        Catch Exp As Exception
            Dim Error_Desc As String
            Dim objException As New fccException
            Error_Desc = " Checking for the number of stock on hand "
            objException.GetErrorMessage(Exp, Error_Desc)
            Throw Exp
        End Try
    End Function

    ''' <summary>
    ''' Lists warranty rows at one location with one mobile type, optionally for one model, and
    ''' returns them in a DataSet. Results are limited to stock whose category is in the list
    ''' produced by clsCategoryMasterHandler.getCategoryConstraintsCond for userType.
    ''' </summary>
    Public Function SearchData(ByVal userCode As String, ByVal rolename As String, ByVal strLoc As String, ByVal strModelCode As String, ByVal strModelType As String, ByVal userType As String) As DataSet
        Security.com.security.util.SecurityInfo.setMethodName("SearchData")
        Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")
        Dim objAuthorizationManager As New AuthorizationManager

        Try
            Dim strSQL As String
            Dim dsData As DataSet

            Dim strSQL1 As String = ""
            ' Only the exact lowercase value "all" drops the model filter; "ALL" or an empty
            ' string is still matched against model_code. @model_code is sent either way, and when
            ' the filter is dropped the statement simply does not refer to it.
            If Not (strModelCode = "all") Then
                strSQL1 = " and w.model_code = @model_code"
            End If
            Dim objCategoryMasterHandler As clsCategoryMasterHandler
            objCategoryMasterHandler = New clsCategoryMasterHandler

            ' The category condition is inserted as text inside IN (...), so whatever
            ' getCategoryConstraintsCond returns must be a valid comma-separated SQL value list.
            ' An empty string would leave IN () and the statement would not parse.
            strSQL = "SELECT w.mobile_slno,w.stk_code,w.model_code,w.mobile_type,w.fcc_set,w.void_wty,w.wty_end_dt FROM tbl_gen_warranty w,tbl_mst_stock s WHERE w.stk_code= s.stk_code and w.loc_code = @loc_code " & strSQL1 & " and mobile_type = @mobile_type and s.cat_code IN (" & objCategoryMasterHandler.getCategoryConstraintsCond(userType) & ")"

            dsData = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@loc_code", If(strLoc, "")), New SqlParameter("@mobile_type", If(strModelType, "")), New SqlParameter("@model_code", If(strModelCode, "")))

            Return dsData

        Catch Exp As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(Exp, " :- Searching in Master Warranty ")
            Throw Exp
        End Try
    End Function

    ''' <summary>
    ''' Runs the same search as SearchData, with the same category restriction, but filters by an
    ''' exact stock code instead of a model code. Location, stock code and mobile type are all
    ''' always applied.
    ''' </summary>
    Public Function SearchDataByStock(ByVal userCode As String, ByVal rolename As String, ByVal strLoc As String, ByVal strStockCode As String, ByVal strModelType As String, ByVal userType As String) As DataSet
        Security.com.security.util.SecurityInfo.setMethodName("SearchDataByStock")
        Security.com.security.util.SecurityInfo.setClsName("clsWarrantyMasterHandler")
        Dim objAuthorizationManager As New AuthorizationManager


        Try

            Dim strSQL As String
            Dim dsData As DataSet

            Dim objCategoryMasterHandler As clsCategoryMasterHandler
            objCategoryMasterHandler = New clsCategoryMasterHandler
            ' Blank inputs are not skipped here: an empty or Nothing value is sent as an empty
            ' string and matched literally against its column.
            strSQL = "SELECT w.mobile_slno,w.stk_code,w.model_code,w.mobile_type,fcc_set,void_wty,wty_end_dt FROM tbl_gen_warranty w,tbl_mst_stock s WHERE w.loc_code = @loc_code and w.stk_code = @stk_code and mobile_type = @mobile_type " & " and w.stk_code = s.stk_code and s.cat_code in(" & objCategoryMasterHandler.getCategoryConstraintsCond(userType) & ")"

            dsData = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@loc_code", If(strLoc, "")), New SqlParameter("@stk_code", If(strStockCode, "")), New SqlParameter("@mobile_type", If(strModelType, "")))

            Return dsData
        Catch Exp As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(Exp, " :- Searching in Master Warranty ")
            Throw Exp
        End Try
    End Function

End Class
