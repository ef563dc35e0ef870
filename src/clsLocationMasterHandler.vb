Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Encryption


''' <summary>
''' Data-access class for location master records and related location settings: each method builds
''' SQL text or names a stored procedure, binds SqlParameter values, and runs it through SqlHelper.
''' Results come back as a DataSet, an open SqlDataReader, a scalar, a row count or a flag. Every
''' call gets its connection string the same way: it reads the session value "DBConnection" and uses
''' it as the key into AppSettings, so these methods only work inside an HTTP request whose session
''' has that entry. LoadData fills a clsLocationMaster that UpdateData or DeleteData can later send
''' back, and the insert and update paths turn wksp_level 0 into NULL, which LoadData reads back as
''' 0. Most failures are passed with a context label to fccException.GetErrorMessage and rethrown,
''' but some methods swallow errors and return Nothing or -1.
''' </summary>
Public Class clsLocationMasterHandler

#Region "Instance Variables"
 Dim categories As String
 Dim brands As String
#End Region

#Region "snapshot"
 ''' <summary>
 ''' Copies each stock-on-hand row with qty above 0 into tbl_str_snapshot, provided its stock master
 ''' row (joined on stk_code, which also supplies cat_code) has a category other than '10'. Any
 ''' failure is rethrown. On success the function ends without a Return, so callers receive Nothing.
 ''' </summary>
 Public Function Snapshot() As String
  Try

   Dim count As Object
   count = New Object
   Dim strSQL As String
   strSQL = "	INSERT INTO [tbl_str_snapshot]  (LOC_CODE , STK_CODE , QTY , QTYFULLSTOCK , CREATED_BY , CREATED_DT , CAT_CODE, MOBILE_TYPE)"
   ' SQL Server treats a number subtracted from a datetime as a fraction of a day, so
   ' getdate()-0.035 stamps each row 0.035 × 1440 = 50.4 minutes before the server clock;
   ' created_by is the fixed literal 'system' written into the text.
   strSQL = strSQL & "	SELECT hand.loc_code , hand.stk_code , hand.qty , hand.qtyFullStock , '" & "system" & "' , getdate()-0.035 , stock.cat_code , hand.mobile_type     from   [tbl_gen_stock_on_hand] hand"
   strSQL = strSQL & "       inner Join [tbl_mst_stock] stock on (hand.stk_code = stock.stk_code)"
   ' Rows with zero or negative quantity are left out, so the snapshot holds only positive
   ' balances of non-'10' categories.
   strSQL = strSQL & "	         where hand.qty > 0 and stock.cat_code <> '10' "
   ' The session value is a key name, not a connection string: AppSettings maps it to the actual
   ' connection string, and a missing session entry makes ToString throw before any SQL runs.
   count = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)

  Catch ex As Exception
   Throw ex
  End Try
 End Function
#End Region

''' <summary>
''' Reads the description of the tbl_mst_ranges row whose type_code is 'general spare' and returns
''' it as a location code.
''' </summary>
Public Function GetGeneralSpareLocCode() As String
 Try
  Dim count As Object
  count = New Object
  Dim strSQL As String

  strSQL = "select description from tbl_mst_ranges where type_code='general spare'"
  count = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
  Dim LocId As String
  ' No matching row makes ExecuteScalar return Nothing, which gives "". A NULL description arrives
  ' as DBNull, whose ToString is also "". Any exception is swallowed by the empty Catch, so the
  ' function then ends without a Return and gives Nothing rather than "".
  If Not count Is Nothing Then
   LocId = count.ToString
  Else
   LocId = ""
  End If
  Return LocId
 Catch
 End Try
End Function


#Region "charge level"
 ''' <summary>
 ''' Returns the result of stored procedure GetLocChargeLevel for one location. On any failure the
 ''' empty Catch lets the function end without a Return, so callers must check for Nothing before
 ''' reading tables.
 ''' </summary>
 Public Function GetLocChargeLevels(ByVal LocationCode As String) As DataSet
  Try
   Dim ds As New DataSet
   Dim param(0) As SqlParameter
   param(0) = New SqlParameter("@loc_code", LocationCode)
   ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "GetLocChargeLevel", param)
   Return ds
  Catch
  End Try
 End Function

 ''' <summary>
 ''' Builds a price list with one row per tbl_mst_ranges entry whose description starts with
 ''' 'Level', plus rows for the 'software' entry, joined by UNION so identical rows collapse.
 ''' Failures are swallowed and Nothing is returned.
 ''' </summary>
 Public Function GetAllChargeLevelsAndSoftware(ByVal stk As String, ByVal model As String) As DataSet
  Try
   Dim strSQL As String = ""
   Dim param(1) As SqlParameter
   param(0) = New SqlParameter("@model", If(model, ""))
   param(1) = New SqlParameter("@stk", If(stk, ""))
   ' VB compares a Nothing string as equal to "", so a Nothing model takes this branch and is
   ' bound as "". In this branch prices come from the average shelf_price of all the model's stock
   ' in categories '00' and '09'.
   If model <> "F" Then
    ' Each level price is range1 multiplied by the average shelf price per 1000, rounded to the
    ' nearest hundred. For example, an average of 25000 and a range1 of 38 give 38 × 25 = 950, and
    ' round(950,-2) gives 1000.
    strSQL = " select distinct [description],(round(range1*((select avg(shelf_price) from tbl_mst_stock where model_code=@model and cat_code in ('00','09'))/1000),-2)) range1 "
    strSQL += " from tbl_mst_ranges where [description] like 'Level%' "
    strSQL += " union "

    ' The software price is the average shelf price times given_value, clamped between range1 and
    ' range2 of the 'service'/'software' range row, then rounded to hundreds. With given_value
    ' 0.02, range1 500 and range2 3000, an average of 20000 gives 400, which is raised to 500. An
    ' average of 60000 gives 1200, which is kept.
    strSQL += " select distinct [description],(select round ((case when (avg(shelf_price)*r.given_value < range1) then range1 when (avg(shelf_price)*r.given_value > range2) then range2 "
    strSQL += " else avg(shelf_price)*r.given_value end ),-2) "
    strSQL += " from tbl_mst_stock s inner join tbl_mst_ranges r on r.type_code='service' and r.description='software' "
    strSQL += " where model_code=@model and (cat_code='00' or cat_code='09') "
    strSQL += " 	group by given_value,range1,range2) "
    ' The outer select runs over the 'software' range rows, so the scalar subquery's value appears
    ' once per such row before DISTINCT and UNION remove duplicates.
    strSQL += "  range1 from tbl_mst_ranges where [description]='software'"
   Else
    ' With model "F" the level prices use the single shelf_price of stock code stk instead of a
    ' model average. An stk with no stock row makes the subquery NULL, so every level price is
    ' NULL.
    strSQL = " select distinct [description],(round(range1*((select shelf_price from tbl_mst_stock where stk_code=@stk)/1000),-2)) range1 "
    strSQL += " from tbl_mst_ranges where [description] like 'Level%' "
    strSQL += " union "
    strSQL += " select distinct [description],(select round ((case when (avg(shelf_price)*r.given_value < range1) then range1 when (avg(shelf_price)*r.given_value > range2) then range2 "
    strSQL += " else avg(shelf_price)*r.given_value end ),-2) "

    strSQL += " from tbl_mst_stock s inner join tbl_mst_ranges r on r.type_code='service' and r.description='software' "

    ' The model is looked up from stk, so the software price still averages all '00'/'09' stock of
    ' that model, unlike the level rows of this branch.
    strSQL += " where model_code=(select model_code from tbl_mst_stock where stk_code=@stk) and (cat_code='00' or cat_code='09') "
    strSQL += " 	group by given_value,range1,range2) "

    strSQL += "  range1 from tbl_mst_ranges where [description]='software'"
   End If
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
  Catch
  End Try
 End Function


 ''' <summary>
 ''' Returns loc_code, loc_name and price_group for one location. An unknown code gives an empty
 ''' table, and any failure gives Nothing.
 ''' </summary>
 Public Function GetPriceGroup(ByVal LocationCode As String) As DataSet
  Try
   Dim strSQL As String = ""
   strSQL = "Select loc_code , loc_name , price_group from tbl_mst_location "
   strSQL = strSQL + " where loc_code =@loc_code "
   Dim param(0) As SqlParameter
   param(0) = New SqlParameter("@loc_code", If(LocationCode, ""))

   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
  Catch
  End Try
 End Function

#End Region
 ''' <summary>
 ''' Lists active locations of type 'W' or 'G' beneath a placeholder row whose loc_code is '0' and
 ''' loc_name is 'Select', joined by UNION. UNION also removes duplicate rows, and with no ORDER BY
 ''' the server does not promise that the placeholder comes first.
 ''' </summary>
 Public Function getWorkshopsStores(Optional ByVal iWrksLevel As Integer = 0) As DataSet
  Try
   Dim strSQL As String = "select '0' as loc_code , 'Select' as loc_name UNION "
   strSQL += "SELECT loc_code, loc_name FROM tbl_mst_location WHERE (loc_type = 'W'or loc_type='G') and active = 'Y'"
   ' Zero means no level filter. Any other value is appended as an integer literal, so 2 gives "
   ' AND wksp_level=2". It belongs to the WHERE of the second SELECT, so the placeholder row is
   ' never filtered out.
   If iWrksLevel <> 0 Then
    strSQL &= " AND wksp_level=" & iWrksLevel & ""
   End If
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
  Catch ex As Exception
   ' The exception goes with a context label to fccException.GetErrorMessage and is then rethrown
   ' to the caller; the same pattern repeats through most of this class.
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " get workshops in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function
 Public Shared Function ListLocations_arranged_province(Optional ByVal type As String = "", Optional ByVal type2 As String = "", Optional ByVal user_code As String = "") As DataSet
  Dim dsShowrooms As New DataSet
  Dim strsql As String
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", type)
   param(2) = New SqlParameter("@loc_type2", type2)
   param(3) = New SqlParameter("@wksl", "")
   dsShowrooms = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_view", param)
   Return dsShowrooms
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " ListShowrooms in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 Public Shared Function ListLocations_arranged_province_zone(ByVal zone As String, Optional ByVal type As String = "", Optional ByVal type2 As String = "", Optional ByVal user_code As String = "") As DataSet
  Dim dsShowrooms As New DataSet
  Dim strsql As String
  Try
   Dim param(4) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", type)
   param(2) = New SqlParameter("@loc_type2", type2)
   param(3) = New SqlParameter("@wksl", "")
   param(4) = New SqlParameter("@zone", zone)
   dsShowrooms = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_zone_view", param)
   Return dsShowrooms
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " ListShowrooms in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

#Region "Checking the value"
 ''' <summary>
 ''' Returns True when no location has strloccodeshw in its wksp_shw column, and False when at least
 ''' one does.
 ''' </summary>
 Public Function CheckAllocatedToWorkshop(ByVal strloccodeshw As String) As Boolean
  Try
   Dim count As String
   Dim strSQL As String
   strSQL = "select loc_name from tbl_mst_location where wksp_shw=@wksp_shw"
   Dim param(0) As SqlParameter
   param(0) = New SqlParameter("@wksp_shw", If(strloccodeshw, ""))
   ' ExecuteScalar returns Nothing only when the query yields no rows, so any match, even several,
   ' gives False. A Nothing argument is bound as "".
   count = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
   If IsNothing(count) Then
    Return True
   Else
    Return False
   End If
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " checkduplicate in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Returns True when loc_code is not yet present in tbl_mst_location, meaning the code is free to
 ''' insert, and False when a row already has it.
 ''' </summary>
 Public Function CheckDuplicate(ByVal strloccode As String) As Boolean
  Dim count As String = ""
  Try
   Dim strsql As String = "select loc_name from tbl_mst_location where loc_code=@loc_code"
   Dim param(0) As SqlParameter
   param(0) = New SqlParameter("@loc_code", If(strloccode, ""))
   count = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, param)
   If IsNothing(count) Then
    Return True
   Else
    Return False
   End If
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " checkduplicate in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

#End Region

#Region "Inserting the data"
 ''' <summary>
 ''' Sends the whole location record to spr_Insert_tbl_mst_location and reports True only when
 ''' ExecuteNonQuery returns a positive row count. If the procedure suppresses row counts, ADO.NET
 ''' returns -1 and the method reports False.
 ''' </summary>
 Public Function InsertData(ByVal objDClass As clsLocationMaster) As Boolean
  Dim param(19) As SqlParameter
  Try
   param(0) = New SqlParameter("@loc_code", objDClass.loc_code)
   param(1) = New SqlParameter("@loc_name", objDClass.loc_name)
   param(2) = New SqlParameter("@loc_type", objDClass.loc_type)
   param(3) = New SqlParameter("@cost_center", objDClass.cost_center)
   ' A wksp_level of 0 is stored as NULL, the reverse of LoadData, which reads a NULL level back
   ' as 0. A record that is loaded and saved again therefore keeps its NULL.
   If objDClass.wksp_level = 0 Then
    param(4) = New SqlParameter("@wksp_level", DBNull.Value)
   Else
    param(4) = New SqlParameter("@wksp_level", objDClass.wksp_level)
   End If
   param(5) = New SqlParameter("@wksp_shw", objDClass.wksp_shw)
   param(6) = New SqlParameter("@allow_update_price", objDClass.allow_update_price)
   param(7) = New SqlParameter("@phone", objDClass.phone)
   param(8) = New SqlParameter("@addr1", objDClass.addr1)
   param(9) = New SqlParameter("@addr2", objDClass.addr2)
   param(10) = New SqlParameter("@manager", objDClass.manager)
   param(11) = New SqlParameter("@supervisor", objDClass.supervisor)
   param(12) = New SqlParameter("@upd_by", objDClass.upd_by)
   param(13) = New SqlParameter("@upd_dt", objDClass.upd_dt)
   param(14) = New SqlParameter("@active", objDClass.active)
   param(15) = New SqlParameter("@created_by", objDClass.created_by)
   param(16) = New SqlParameter("@iscala_custm_code", objDClass.iscala_custm_code)
   param(17) = New SqlParameter("@warehouse_code", objDClass.warehouse_code)
   param(18) = New SqlParameter("@loc_type2", objDClass.loc_type2)
   param(19) = New SqlParameter("@province_code", objDClass.m_province_code)
   ' The Boolean is computed from the affected-row count, so a count of 0 and a count of -1 both
   ' give False; exceptions go to the Catch instead.
   Dim bInsert As Boolean = (SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_mst_location", param) > 0)
   If bInsert Then
    Return True
   Else
    Return False
   End If
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " InsertData in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

#End Region

#Region "updating the data"
 ''' <summary>
 ''' Uses the same field mapping as InsertData, without created_by, against
 ''' spr_Update_tbl_mst_location. The parameters are listed in a different order, which does not
 ''' matter because stored-procedure parameters bind by name.
 ''' </summary>
 Public Function UpdateData(ByVal objDClass As clsLocationMaster) As Boolean
  Dim param(18) As SqlParameter
  Try
   param(0) = New SqlParameter("@loc_code", objDClass.loc_code)
   param(1) = New SqlParameter("@loc_name", objDClass.loc_name)
   param(2) = New SqlParameter("@loc_type", objDClass.loc_type)
   param(3) = New SqlParameter("@cost_center", objDClass.cost_center)
   If objDClass.wksp_level = 0 Then
    param(4) = New SqlParameter("@wksp_level", DBNull.Value)
   Else
    param(4) = New SqlParameter("@wksp_level", objDClass.wksp_level)
   End If
   param(5) = New SqlParameter("@wksp_shw", objDClass.wksp_shw)
   param(6) = New SqlParameter("@allow_update_price", objDClass.allow_update_price)
   param(7) = New SqlParameter("@phone", objDClass.phone)
   param(8) = New SqlParameter("@addr1", objDClass.addr1)
   param(9) = New SqlParameter("@addr2", objDClass.addr2)
   param(10) = New SqlParameter("@manager", objDClass.manager)
   param(11) = New SqlParameter("@supervisor", objDClass.supervisor)
   param(12) = New SqlParameter("@iscala_custm_code", objDClass.iscala_custm_code)
   param(13) = New SqlParameter("@warehouse_code", objDClass.warehouse_code)
   param(14) = New SqlParameter("@upd_by", objDClass.upd_by)
   param(15) = New SqlParameter("@upd_dt", objDClass.upd_dt)
   param(16) = New SqlParameter("@active", objDClass.active)
   param(17) = New SqlParameter("@loc_type2", objDClass.loc_type2)
   param(18) = New SqlParameter("@province_code", objDClass.m_province_code)
   ' True only when the procedure reports at least one changed row. A zero or suppressed count
   ' gives False, even if the call itself succeeded.
   Dim bUpdate As Boolean = (SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_location", param) > 0)
   If bUpdate Then
    Return True
   Else
    Return False
   End If
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " UpdateData in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

#End Region

#Region "deleting the data"
 Public Function DeleteData(ByVal objDClass As clsLocationMaster) As String
  Dim param(1) As SqlParameter
  Dim strDeleteResult As String
  Try
   param(0) = New SqlParameter("@loc_code", objDClass.loc_code)
   param(1) = New SqlParameter("@message", SqlDbType.VarChar, 10)
   ' The output direction is needed for the procedure to write the value back into param(1) once
   ' it finishes.
   param(1).Direction = ParameterDirection.Output
   SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Delete_tbl_mst_location", param)
   ' An output value is only set after ExecuteNonQuery completes, so this read must follow the
   ' call. A NULL output becomes "" through DBNull.ToString.
   strDeleteResult = param(1).Value.ToString
   Return (strDeleteResult)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " :- Deleting in Location Master "
   TSEx.GetErrorMessage(ex, strerMsg)
   Throw ex
  End Try
 End Function

#End Region

#Region "loading data"
 ''' <summary>
 ''' Fills the passed clsLocationMaster in place from the row whose loc_code equals the object's
 ''' current loc_code. Returns True if such a row was found; otherwise the object is left untouched
 ''' and False is returned.
 ''' </summary>
 Public Function LoadData(ByRef objClassData As clsLocationMaster) As Boolean
  Dim tmploc_code As String = objClassData.loc_code
  Dim param(0) As SqlParameter
  Dim strSQL As String
  Dim bRetifLoad As Boolean = False
  Dim sdrLoc As SqlDataReader
  Try
   strSQL = "SELECT loc_code,loc_name,loc_type,cost_center,wksp_level,wksp_shw,phone," & _
       "addr1,addr2,manager,supervisor,warehouse_code,iscala_custm_code,upd_by,upd_dt,active,allow_update_price,loc_type2,province_code FROM tbl_mst_location WHERE loc_code = @loc_code"
   ' A Nothing loc_code is bound as "", which finds no row unless a location has an empty code.
   param(0) = New SqlParameter("@loc_code", If(tmploc_code, ""))
   sdrLoc = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)

   ' Only the first row is read. The columns copied with CStr and no DBNull check must be
   ' non-NULL, because CStr of DBNull throws and the error is then rethrown from the Catch.
   If (sdrLoc.Read()) Then
    objClassData.loc_code = CStr(sdrLoc("loc_code"))
    objClassData.loc_name = CStr(sdrLoc("loc_name"))
    objClassData.loc_type = CStr(sdrLoc("loc_type"))
    objClassData.cost_center = CStr(sdrLoc("cost_center"))
    ' A NULL level maps to 0, matching InsertData and UpdateData, which turn 0 back into NULL.
    If IsDBNull(sdrLoc("wksp_level")) Then
     objClassData.wksp_level = 0
    Else
     objClassData.wksp_level = CInt(sdrLoc("wksp_level"))
    End If

    ' A NULL loc_type2 leaves the object's earlier value in place, as does a NULL upd_dt below,
    ' while a NULL province_code becomes "0".
    If Not sdrLoc("loc_type2") Is DBNull.Value Then
     objClassData.loc_type2 = CStr(sdrLoc("loc_type2"))
    End If

    If IsDBNull(sdrLoc("province_code")) Then
     objClassData.province_code = "0"
    Else
     objClassData.province_code = CStr(sdrLoc("province_code"))
    End If

    objClassData.wksp_shw = CStr(sdrLoc("wksp_shw"))
    objClassData.phone = CStr(sdrLoc("phone"))
    objClassData.allow_update_price = CStr(sdrLoc("allow_update_price"))
    objClassData.addr1 = CStr(sdrLoc("addr1"))
    objClassData.addr2 = CStr(sdrLoc("addr2"))
    objClassData.warehouse_code = CStr(sdrLoc("warehouse_code"))
    objClassData.iscala_custm_code = CStr(sdrLoc("iscala_custm_code"))
    objClassData.manager = CStr(sdrLoc("manager"))
    objClassData.supervisor = CStr(sdrLoc("supervisor"))
    objClassData.upd_by = CStr(sdrLoc("upd_by"))

    If Not (sdrLoc("upd_dt") Is DBNull.Value) Then
     objClassData.upd_dt = CDate(sdrLoc("upd_dt"))
    End If

    objClassData.active = CStr(sdrLoc("active"))

    bRetifLoad = True
   End If
   ' The reader is closed before returning so that its connection is released.
   sdrLoc.Close()
   Return bRetifLoad
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " LoadData in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

#End Region

#Region "listing the data"
 ''' <summary>
 ''' Returns every location, active or not, ordered by type then name. listDataNew below runs the
 ''' same select limited to active = 'Y'.
 ''' </summary>
 Public Function listData() As DataSet
  Dim strsql As String
  Try
   strsql = "select loc_code,loc_name,loc_type,cost_center,wksp_level,wksp_shw,phone,addr1,addr2,manager,supervisor,warehouse_code,iscala_custm_code,upd_by,upd_dt,active from tbl_mst_location order by loc_type,loc_name"
   Return (SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql))
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " listData in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 Public Function listDataNew() As DataSet
  Dim strsql As String
  Try
   strsql = "select loc_code,loc_name,loc_type,cost_center,wksp_level,wksp_shw,phone,addr1,addr2,manager,supervisor,warehouse_code,iscala_custm_code,upd_by,upd_dt,active from tbl_mst_location "
   strsql = strsql + " where active='Y' "
   strsql = strsql + "  order by loc_type,loc_name"
   Return (SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql))
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " listData in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Returns active showrooms (loc_type 'S'), filtered by loc_type2 only when strSecType is not
 ''' empty. A Nothing argument fails at Equals with a NullReferenceException.
 ''' </summary>
 Public Function ListShowrooms(Optional ByVal strSecType As String = "") As DataSet
  Try
   Dim strSQL As String = "SELECT loc_code, loc_name " & _
    " FROM tbl_mst_location WHERE loc_type = 'S' AND active = 'Y' "
   If Not strSecType.Equals("") Then
    ' The clause starts with AND and ends with a space, so it joins the fixed WHERE to the ORDER
    ' BY that follows.
    strSQL &= "AND loc_type2 = @loc_type2 "
   End If
   strSQL &= "ORDER BY loc_type2, loc_name "
   Dim param(0) As SqlParameter
   ' @loc_type2 is bound even when the clause is omitted, and the server ignores an unreferenced
   ' parameter, so one parameter array serves both query forms.
   param(0) = New SqlParameter("@loc_type2", strSecType)
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " ListShowrooms in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' With no declared return type the function returns Object, holding a DataSet of active stores
 ''' (type 'G') ordered by name. There is no Try, so errors reach the caller directly.
 ''' </summary>
 Public Shared Function listStores()
  Dim strSQL As String = "SELECT loc_code, loc_name from tbl_mst_location where loc_type=  'G' and active = 'Y' order by loc_name "
  Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
 End Function

 ''' <summary>
 ''' Same shape for active showrooms whose loc_type is 'S' and loc_type2 is 'R'.
 ''' </summary>
 Public Shared Function listShowroomsNew()
  Dim strSQL As String = "SELECT loc_code, loc_name from tbl_mst_location where loc_type=  'S' and loc_type2=  'R' and active = 'Y' order by loc_name "
  Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
 End Function

 ''' <summary>
 ''' Sends the same procedure and parameters as ListLocations_arranged_province, but all three
 ''' filters are required arguments.
 ''' </summary>
 Public Shared Function ListLocations(ByVal type As String, ByVal type2 As String, ByVal user_code As String) As DataSet
  Dim dsShowrooms As New DataSet
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", type)
   param(2) = New SqlParameter("@loc_type2", type2)
   param(3) = New SqlParameter("@wksl", "")
   dsShowrooms = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_view", param)
   Return dsShowrooms
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " ListShowrooms in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 Public Shared Function ListLocationsZone(ByVal zone As String, ByVal type As String, ByVal type2 As String, ByVal user_code As String) As DataSet
  Dim dsShowrooms As New DataSet
  Try
   Dim param(4) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", type)
   param(2) = New SqlParameter("@loc_type2", type2)
   param(3) = New SqlParameter("@wksl", "")
   param(4) = New SqlParameter("@zone", zone)
   dsShowrooms = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_zone_view", param)
   Return dsShowrooms
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " ListShowrooms in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Same parameters and procedure as ListLocations.
 ''' </summary>
 Public Shared Function ListLocations2008(ByVal type As String, ByVal type2 As String, ByVal user_code As String) As DataSet
  Dim dsShowrooms As New DataSet
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", type)
   param(2) = New SqlParameter("@loc_type2", type2)
   param(3) = New SqlParameter("@wksl", "")
   dsShowrooms = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_view", param)
   Return dsShowrooms
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " ListShowrooms in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Returns the three Loc/Phone column pairs of tbl_all_showrooms, each renamed by an alias fixed
 ''' in the query text. Callers see those aliases as column names, so editing them changes what
 ''' callers must look up.
 ''' </summary>
 Public Shared Function ListAllShowroom() As DataSet


  Dim dsShowrooms As New DataSet
  Try

   Dim strsql = "select Loc1 'ÇÓã ÇáÕÇáÉ',Phone1 'åÇÊÝ',Loc2 'ÇÓã ÇáÕÇáÉ',Phone2 'åÇÊÝ',Loc3 'ÇÓã ÇáÕÇáÉ',Phone3 'åÇÊÝ' from tbl_all_showrooms"

   dsShowrooms = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql)
   Return dsShowrooms
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " ListShowrooms in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Returns the one location whose code is fixed in the query, or an empty table if that row is
 ''' absent.
 ''' </summary>
 Public Shared Function ListLocationsIT() As DataSet
  Dim dsShowrooms As New DataSet
  Try
   Dim strSQL As String = ""

   strSQL = "select loc_code , loc_name  from tbl_mst_location  where  loc_code ='s999'"
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " ListShowrooms in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 Public Shared Function ListLocationsProvince(ByVal prov_code As String, ByVal type As String, ByVal type2 As String, ByVal user_code As String) As DataSet
  Dim dsShowrooms As New DataSet
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", type)
   param(2) = New SqlParameter("@loc_type2", type2)
   param(3) = New SqlParameter("@prov_code", prov_code)
   dsShowrooms = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_province_view", param)
   Return dsShowrooms
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " ListShowrooms in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Same parameters and procedure as ListLocationsProvince.
 ''' </summary>
 Public Shared Function ListLocationsProvince2008(ByVal prov_code As String, ByVal type As String, ByVal type2 As String, ByVal user_code As String) As DataSet
  Dim dsShowrooms As New DataSet
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", type)
   param(2) = New SqlParameter("@loc_type2", type2)
   param(3) = New SqlParameter("@prov_code", prov_code)
   dsShowrooms = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_province_view", param)
   Return dsShowrooms
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " ListShowrooms in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Sends only the user code and the two type filters to spr_get_user_province_view_type2, with no
 ''' level or province parameter.
 ''' </summary>
 Public Shared Function ListLocationsProvinceType2(ByVal type As String, ByVal type2 As String, ByVal user_code As String) As DataSet
  Dim dsProvinces As New DataSet
  Try
   Dim param(2) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", type)
   param(2) = New SqlParameter("@loc_type2", type2)
   dsProvinces = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_province_view_type2", param)
   Return dsProvinces
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " ListShowrooms in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 '-------------listing data with workshopname
 Public Function listDatawithworkshopname(ByVal strSearch As String, ByVal strOrderBy As String) As DataSet
  ' strSearch and strOrderBy are appended to the SQL text exactly as given. strSearch must be
  ' empty or a complete clause starting with a space and WHERE, and strOrderBy must be empty or a
  ' full ORDER BY clause. An empty strOrderBy sorts by loc_type, loc_type2, loc_name.
  Try
   Dim strSQL As String
   strSQL = "select loc_code,loc_name,loc_type,cost_center,ISNULL(L.province_code,'')province_code ,ISNULL(L.wksp_level,'') wksp_level,"
   ' wksp_shw is replaced by the name of the location it points to, or '' when it points nowhere,
   ' so callers get a name in this column, not a code.
   strSQL &= "ISNULL((select DISTINCT L1.loc_name from tbl_mst_location as L1 where L1.loc_code=L.wksp_shw),'') wksp_shw"
   strSQL &= ",phone,addr1,addr2,manager,supervisor,warehouse_code,iscala_custm_code,upd_by,upd_dt,active"
   strSQL &= " from tbl_mst_location AS L "
   ' For example, " where active='Y'" with an empty strOrderBy yields "... from tbl_mst_location
   ' AS L  where active='Y' order by loc_type,loc_type2 ,loc_name ".
   strSQL &= strSearch
   If strOrderBy = "" Then
    strSQL &= " order by loc_type,loc_type2 ,loc_name "
   Else
    strSQL &= strOrderBy
   End If
   Return (SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL))
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " listdatawithworkshopnameData in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg)
   Throw ex
  End Try
 End Function
#End Region


#Region "listing the data in combo"
 ''' <summary>
 ''' Returns active locations including created_by and created_dt, with no ordering.
 ''' </summary>
 Public Function listDataCombo() As DataSet
  Dim strsql As String
  Try
   strsql = "select loc_code,loc_name,loc_type,cost_center,wksp_level,wksp_shw,phone,addr1,addr2,manager,supervisor,warehouse_code,iscala_custm_code,upd_by,upd_dt,active,created_by,created_dt from tbl_mst_location where active = 'Y'"
   Return (SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql))
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " listdatacomboData in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

#End Region

 ''' <summary>
 ''' Asks spr_get_user_locations_view for the user's locations with type fixed to 'S' and no
 ''' secondary-type or level filter.
 ''' </summary>
 Public Function getShowrooms(ByVal str As String, ByVal user_code As String) As DataSet
  Dim strsql As String
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", "S")
   param(2) = New SqlParameter("@loc_type2", "")
   param(3) = New SqlParameter("@wksl", "")
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_view", param)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " getshowrooms in clsLocationsMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

#Region "Getting the workshops"
 ''' <summary>
 ''' workshopType is placed inside IN (...) verbatim, so it must be a comma-separated list of quoted
 ''' literals such as the default "'W','R'"; an unquoted value is read as a column name or breaks
 ''' the syntax. The result begins with the '0'/'Select' placeholder row through UNION.
 ''' </summary>
 Public Function getWorkshops(Optional ByVal workshopType As String = "'W','R'", Optional ByVal iWrksLevel As Integer = 0) As DataSet
  Try
   Dim strSQL As String = "select '0' as loc_code , 'Select' as loc_name UNION "
   strSQL = strSQL & "SELECT loc_code, loc_name FROM tbl_mst_location WHERE loc_type in (" & workshopType & ") and active = 'Y'"
   ' As in getWorkshopsStores, 0 skips the level filter and any other value is appended as an
   ' integer literal on the second SELECT only.
   If iWrksLevel <> 0 Then
    strSQL &= " AND wksp_level=" & iWrksLevel & ""
   End If
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " get workshops in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Same as getWorkshops, except that workshopType2 is compared with = and so also needs its own
 ''' quotes, as in the default "'V'".
 ''' </summary>
 Public Function getWorkshopsNew(Optional ByVal workshopType As String = "'W'", Optional ByVal workshopType2 As String = "'V'", Optional ByVal iWrksLevel As Integer = 0) As DataSet
  Try
   Dim strSQL As String = "select '0' as loc_code , 'Select' as loc_name UNION "
   strSQL = strSQL & "SELECT loc_code, loc_name FROM tbl_mst_location WHERE loc_type in (" & workshopType & ") and loc_type2=" & workshopType2 & "  and active = 'Y'"
   If iWrksLevel <> 0 Then
    strSQL &= " AND wksp_level=" & iWrksLevel & ""
   End If
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " get workshops in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Same query text as getWorkshops.
 ''' </summary>
 Public Function getWorkshops2008(Optional ByVal workshopType As String = "'W','R'", Optional ByVal iWrksLevel As Integer = 0) As DataSet
  Try
   Dim strSQL As String = "select '0' as loc_code , 'Select' as loc_name UNION "
   strSQL = strSQL & "SELECT loc_code, loc_name FROM tbl_mst_location WHERE loc_type in (" & workshopType & ") and active = 'Y'"
   If iWrksLevel <> 0 Then
    strSQL &= " AND wksp_level=" & iWrksLevel & ""
   End If
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " get workshops in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Same as getWorkshops plus ORDER BY loc_name.
 ''' </summary>
 Public Function getWorkshops2(Optional ByVal workshopType As String = "'W','R'", Optional ByVal iWrksLevel As Integer = 0) As DataSet
  Try
   Dim strSQL As String = "select '0' as loc_code , 'Select' as loc_name UNION "
   strSQL = strSQL & "SELECT loc_code, loc_name FROM tbl_mst_location WHERE loc_type in (" & workshopType & ") and active = 'Y'"
   If iWrksLevel <> 0 Then
    strSQL &= " AND wksp_level=" & iWrksLevel & ""
   End If
   ' The ORDER BY sorts the whole UNION, so the 'Select' placeholder is placed alphabetically
   ' among the names rather than necessarily first.
   strSQL += " order by loc_name"
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " get workshops in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

#Region "Getting the Care Workshops"
 ''' <summary>
 ''' Returns active locations whose wksp_shw equals the argument. Unlike the other workshop lists it
 ''' adds no placeholder row, and the value is bound as a parameter.
 ''' </summary>
 Public Function GetWorkshopsCare(ByVal workshopType As String) As DataSet

  Dim strSQL As String = ""
  Try
   strSQL = "SELECT loc_code, loc_name FROM tbl_mst_location WHERE wksp_shw =@wksp_shw and active = 'Y'"
   Dim param(0) As SqlParameter
   param(0) = New SqlParameter("@wksp_shw", If(workshopType, ""))
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " get workshops in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function
#End Region
#End Region

 ''' <summary>
 ''' Returns active locations of one loc_type, optionally limited to one workshop level, beneath the
 ''' placeholder row.
 ''' </summary>
 Public Function getlocationlevel(ByVal loctype As String, ByVal level As String) As DataSet
  Try
   Dim strSQL As String = "select '0' as loc_code , 'Select' as loc_name UNION "
   strSQL = strSQL & "SELECT loc_code, loc_name FROM tbl_mst_location WHERE loc_type = @loc_type"

   ' level must not be Nothing, because Trim is called on it. A non-empty value is converted with
   ' CType, so "2" adds wksp_level=2, while non-numeric text throws and is rethrown.
   If Not level.Trim.Equals("") Then
    strSQL &= " and wksp_level=" & CType(level, Integer)
   End If
   ' The active filter is added after the optional level filter, so both conditions apply only to
   ' the second SELECT.
   strSQL &= " and active = 'Y'"
   Dim param(0) As SqlParameter
   param(0) = New SqlParameter("@loc_type", If(loctype, ""))
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " getlocationlevel in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function

#Region "workshop level 2"
 ''' <summary>
 ''' Combines every active level-1 workshop of type 'W' with active level-2 locations whose wksp_shw
 ''' is strloccode, beneath the placeholder row. The level-2 rows are not limited to type 'W'.
 ''' </summary>
 Public Function getWorkshopsLevel2(ByVal strloccode As String) As DataSet
  Try
   Dim strSQL As String = "select '0' as loc_code , 'Select' as loc_name UNION "
   strSQL &= "SELECT loc_code,loc_name FROM tbl_mst_location WHERE (((loc_type = 'W') AND (wksp_level = 1)) OR ((wksp_level = 2) AND (wksp_shw = @wksp_shw))) and active='Y'"
   Dim param(0) As SqlParameter
   param(0) = New SqlParameter("@wksp_shw", If(strloccode, ""))
   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.ErrorNumber = ""
   Dim strerMsg As String
   strerMsg = " get workshopslevel2 in clsLocationMaster in masterbusinessrules.vb"
   TSEx.GetErrorMessage(ex, strerMsg) 'catched error is referanced with TSEx insted of oclsESS
   Throw ex
  End Try
 End Function
#End Region

#Region "list locations as per location type"
 ''' <summary>
 ''' Returns an open SqlDataReader rather than a DataSet. The caller owns it and must close it to
 ''' release its connection.
 ''' </summary>
 Public Function listLocDetails(ByVal strLocType As String, ByVal user_code As String) As SqlDataReader
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", strLocType)
   param(2) = New SqlParameter("@loc_type2", "")
   param(3) = New SqlParameter("@wksl", "")
   Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_view", param)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.GetErrorMessage(ex, " :- Listing Location ")
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Uses the same procedure as listLocDetails, but the rows are loaded into a DataSet. Any
 ''' exception is swallowed and Nothing is returned, so callers must check for it.
 ''' </summary>
 Public Function listLocation(Optional ByVal strLocType As String = "", Optional ByVal user_code As String = "") As DataSet
  Try
   Dim ds As DataSet
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", strLocType)
   param(2) = New SqlParameter("@loc_type2", "")
   param(3) = New SqlParameter("@wksl", "")
   ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_view", param)
   Return ds
  Catch
   Return Nothing
  End Try
 End Function

 ''' <summary>
 ''' Passes user_code with empty type and level filters to spr_get_user_locations_view and returns
 ''' an open reader that the caller must close.
 ''' </summary>
 Public Shared Function GetTransferLocation(ByVal strLocCode As String, ByVal strTransferType As String, ByVal user_code As String) As SqlDataReader
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", "")
   param(2) = New SqlParameter("@loc_type2", "")
   param(3) = New SqlParameter("@wksl", "")
   Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_view", param)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.GetErrorMessage(ex, "during fetching stock transfer location from clsLocationMasterHandler @@ " & ex.Message)
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Same shape as GetTransferLocation against spr_get_user_locations_view_GSV, again returning an
 ''' open reader that the caller must close.
 ''' </summary>
 Public Shared Function GetTransferLocationGSV(ByVal strLocCode As String, ByVal strTransferType As String, ByVal user_code As String) As SqlDataReader
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", "")
   param(2) = New SqlParameter("@loc_type2", "")
   param(3) = New SqlParameter("@wksl", "")
   Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_view_GSV", param)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.GetErrorMessage(ex, "during fetching stock transfer location from clsLocationMasterHandler @@ " & ex.Message)
   Throw ex
  End Try
 End Function
 ''' <summary>
 ''' Same parameters and procedure as GetTransferLocationGSV.
 ''' </summary>
 Public Shared Function GetTransferLocationGSV2008(ByVal strLocCode As String, ByVal strTransferType As String, ByVal user_code As String) As SqlDataReader
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", "")
   param(2) = New SqlParameter("@loc_type2", "")
   param(3) = New SqlParameter("@wksl", "")
   Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_view_GSV", param)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.GetErrorMessage(ex, "during fetching stock transfer location from clsLocationMasterHandler @@ " & ex.Message)
   Throw ex
  End Try
 End Function
 ''' <summary>
 ''' Returns the loc_ip stored for a location in tbl_mst_IPLocations, or the wildcard '*.*.*.*' when
 ''' no row exists or its loc_ip is NULL.
 ''' </summary>
 Public Shared Function GetIPLocation(ByVal strLocCode As String) As String
  Try
   Dim returnValue As Object
   Dim strSQL As String = "if(exists(select isnull(loc_ip,'*.*.*.*')"
   strSQL &= " from tbl_mst_IPLocations "
   strSQL &= " where loc_code=@loc_code))"
   strSQL &= " begin select isnull(loc_ip,'*.*.*.*')"
   strSQL &= " from tbl_mst_IPLocations "
   strSQL &= " where loc_code=@loc_code"
   strSQL &= " end"
   ' The batch has no ELSE. When the location exists, two result sets are sent, and ExecuteScalar
   ' reads only the first column of the first row of the first set, which gives loc_ip. When the
   ' location does not exist, only this wildcard select runs.
   strSQL &= " begin select '*.*.*.*' end"

   Dim param(0) As SqlParameter
   param(0) = New SqlParameter("@loc_code", If(strLocCode, ""))

   returnValue = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
   ' Nothing would arrive only if no result rows came back, which the batch's final select
   ' prevents, so this branch repeats the same wildcard as a fallback.
   If returnValue Is Nothing Then
    Return "*.*.*.*"
   Else
    Return returnValue.ToString
   End If
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.GetErrorMessage(ex, "during fetching stock transfer location from clsLocationMasterHandler @@ " & ex.Message)
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Calls spr_get_main_store with the category, brand, location and discard values exactly as
 ''' given, with no Nothing substitution. Errors are rethrown without the fccException step.
 ''' </summary>
 Public Shared Function GetTransferLocationOnlyMain(ByVal cat_code As String, ByVal brand_code As String, ByVal loc_code As String, ByVal discard As String) As DataSet
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@cat_code", cat_code)
   param(1) = New SqlParameter("@brand_code", brand_code)
   param(2) = New SqlParameter("@loc_code", loc_code)
   param(3) = New SqlParameter("@discard", discard)


   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_main_store", param)
  Catch ex As Exception
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Same parameters and procedure as GetTransferLocationOnlyMain.
 ''' </summary>
 Public Shared Function GetTransferLocationOnlyMain2008(ByVal cat_code As String, ByVal brand_code As String, ByVal loc_code As String, ByVal discard As String) As DataSet
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@cat_code", cat_code)
   param(1) = New SqlParameter("@brand_code", brand_code)
   param(2) = New SqlParameter("@loc_code", loc_code)
   param(3) = New SqlParameter("@discard", discard)


   Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_main_store", param)
  Catch ex As Exception

   Throw ex
  End Try
 End Function
 ''' <summary>
 ''' Same call as GetTransferLocation; only the error label differs.
 ''' </summary>
 Public Shared Function GetTransferLocationType02(ByVal strLocCode As String, ByVal strTransferType As String, ByVal user_code As String) As SqlDataReader
  Try
   Dim param(3) As SqlParameter
   param(0) = New SqlParameter("@userCode", user_code)
   param(1) = New SqlParameter("@loc_type", "")
   param(2) = New SqlParameter("@loc_type2", "")
   param(3) = New SqlParameter("@wksl", "")
   Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_view", param)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.GetErrorMessage(ex, "during fetching stock transfer location from clsLocationMasterHandler " & ex.Message)
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Returns an open reader over active locations of types 'G', 'W' and 'S', which the caller must
 ''' close.
 ''' </summary>
 Public Shared Function GetLocationReader() As SqlDataReader
  Try
   Dim strSQL As String
   strSQL = "SELECT loc_code, loc_name FROM tbl_mst_location WHERE loc_type IN ('G','W','S') " & _
    "AND active='Y'"
   Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
  Catch ex As Exception
   Dim TSEx As New fccException
   TSEx.GetErrorMessage(ex, "during reterive the location for stores and showroom from clsLocationMasterHandler")
   Throw ex
  End Try
 End Function
#End Region

 ''' <summary>
 ''' Writes seven showroom settings into the generic columns int2 to int8: qty to int2, price to
 ''' int3, qtylow, qtymed and qtyhigh to int4 to int6, accQtyTarget to int7 and accSalesTarget to
 ''' int8. Only rows with loc_type 'S' and loc_type2 'R' match, so any other location's code updates
 ''' nothing and returns 0.
 ''' </summary>
 Public Function updateShowroomAccMinValues(ByVal qty As String, ByVal loc_code As String, ByVal price As String, ByVal qtylow As String, ByVal qtymed As String, ByVal qtyhigh As String, ByVal accQtyTarget As String, ByVal accSalesTarget As String) As Integer
  Dim count As Integer
  Try
   Dim strSQL As String = ""
   strSQL = "update tbl_mst_location set int2 = @int2 ,int3 = @int3,int4 = @int4,int5 = @int5 , int6 = @int6, int7 = @int7, int8 = @int8 where loc_code = @loc_code and loc_type = 'S' and loc_type2 = 'R'"
   Dim param(7) As SqlParameter
   ' Values are sent as strings and converted by the server, with Nothing turned into "". Any
   ' exception, including a failed conversion, is caught and reported as -1. Otherwise the return
   ' value is the number of rows changed.
   param(0) = New SqlParameter("@loc_code", If(loc_code, ""))
   param(1) = New SqlParameter("@int2", If(qty, ""))
   param(2) = New SqlParameter("@int3", If(price, ""))
   param(3) = New SqlParameter("@int4", If(qtylow, ""))
   param(4) = New SqlParameter("@int5", If(qtymed, ""))
   param(5) = New SqlParameter("@int6", If(qtyhigh, ""))
   param(6) = New SqlParameter("@int7", If(accQtyTarget, ""))
   param(7) = New SqlParameter("@int8", If(accSalesTarget, ""))
   count = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
  Catch ex As Exception
   'If some error happens
   count = -1
  End Try
  Return count
 End Function


 Public Function UpdateLocationsTarget(ByVal loc As Object, ByVal low As Object, ByVal med As Object, ByVal high As Object, ByVal nokia_acc As Object, ByVal se As Object, ByVal se_acc As Object, ByVal samsung As Object, ByVal samsung_acc As Object, ByVal samsung_lcd As Object, ByVal iphone As Object, ByVal ipad As Object, ByVal ipod As Object, ByVal apple_acc As Object, ByVal acer_laptop As Object, ByVal acer_desktop As Object, ByVal acer_lcd As Object, ByVal acer_projector As Object, ByVal hp_laptop As Object, ByVal sct_new As Object, ByVal sct_renew As Object, ByVal photo_frame As Object, ByVal hard_disk As Object, ByVal dvd_player As Object, ByVal headset As Object, ByVal wireless_speaker As Object, ByVal zte_modem As Object, ByVal zte_router As Object, ByVal play_station3 As Object, ByVal play_station2 As Object, ByVal play_station_acc As Object, ByVal wii_consul As Object, ByVal wii_acc As Object, ByVal xbox As Object, ByVal xbox_acc As Object, ByVal recharge_cards As Object, ByVal internet_cards As Object) As Integer
  Try
   Dim param(36) As SqlParameter
   param(0) = New SqlParameter("@loc_name", loc)
   param(1) = New SqlParameter("@low", low)
   param(2) = New SqlParameter("@med", med)
   param(3) = New SqlParameter("@high", high)
   param(4) = New SqlParameter("@nokia_acc", nokia_acc)
   param(5) = New SqlParameter("@se", se)
   param(6) = New SqlParameter("@se_acc", se_acc)
   param(7) = New SqlParameter("@samsung", samsung)
   param(8) = New SqlParameter("@samsung_acc", samsung_acc)
   param(9) = New SqlParameter("@iphone", iphone)
   param(10) = New SqlParameter("@ipad", ipad)
   param(11) = New SqlParameter("@ipod", ipod)
   param(12) = New SqlParameter("@apple_acc", apple_acc)
   param(13) = New SqlParameter("@acer_laptop", acer_laptop)
   param(14) = New SqlParameter("@acer_desktop", acer_desktop)
   param(15) = New SqlParameter("@acer_lcd", acer_lcd)
   param(16) = New SqlParameter("@acer_projector", acer_projector)
   param(17) = New SqlParameter("@hp_laptop", hp_laptop)
   param(18) = New SqlParameter("@sct_new", sct_new)
   param(19) = New SqlParameter("@sct_renew", sct_renew)
   param(20) = New SqlParameter("@photo_frame", photo_frame)
   param(21) = New SqlParameter("@hard_disk", hard_disk)
   param(22) = New SqlParameter("@dvd_player", dvd_player)
   param(23) = New SqlParameter("@headset", headset)
   param(24) = New SqlParameter("@wireless_speaker", wireless_speaker)
   ' @samsung_lcd sits at a different position than in the argument list, which is harmless
   ' because stored-procedure parameters bind by name.
   param(25) = New SqlParameter("@samsung_lcd", samsung_lcd)
   param(26) = New SqlParameter("@zte_modem", zte_modem)
   param(27) = New SqlParameter("@zte_router", zte_router)
   param(28) = New SqlParameter("@play_station3", play_station3)
   param(29) = New SqlParameter("@play_station2", play_station2)
   param(30) = New SqlParameter("@play_station_acc", play_station_acc)
   param(31) = New SqlParameter("@wii_consul", wii_consul)
   param(32) = New SqlParameter("@wii_acc", wii_acc)
   param(33) = New SqlParameter("@xbox", xbox)
   param(34) = New SqlParameter("@xbox_acc", xbox_acc)
   param(35) = New SqlParameter("@recharge_cards", recharge_cards)
   param(36) = New SqlParameter("@internet_cards", internet_cards)

   ' A suppressed or zero row count both give 0 here, so a caller cannot tell "no rows" from a
   ' procedure that reports no count.
   If (SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_location_target", param) > 0) Then
    Return 1
   Else
    Return 0
   End If
  Catch ex As Exception
   Throw ex
  End Try
 End Function

 Public Function UpdateLocationsTargetNew(ByVal loc_code As String, ByVal user_code As String, ByVal low As String, ByVal med As String, ByVal high As String, ByVal nokia_acc As String, ByVal se As String, ByVal se_acc As String, ByVal samsung As String, ByVal samsung_acc As String, ByVal iphone As String, ByVal ipad As String, ByVal ipod As String, ByVal apple_acc As String, ByVal acer_laptop As String, ByVal acer_desktop As String, ByVal acer_lcd As String, ByVal acer_projector As String, ByVal hp_laptop As String, ByVal sct_new As String, ByVal sct_renew As String, ByVal photo_frame As String, ByVal hard_disk As String, ByVal dvd_player As String, ByVal headset As String, ByVal wireless_speaker As String, ByVal samsung_lcd As String, ByVal zte_modem As String, ByVal zte_router As String, ByVal play_station3 As String, ByVal play_station2 As String, ByVal play_station_acc As String, ByVal wii_consul As String, ByVal wii_acc As String, ByVal xbox As String, ByVal xbox_acc As String, ByVal recharge_cards As String, ByVal internet_cards As String) As Integer
  Try
   Dim param(37) As SqlParameter
   param(0) = New SqlParameter("@loc_code", loc_code)
   param(1) = New SqlParameter("@low", low)
   param(2) = New SqlParameter("@med", med)
   param(3) = New SqlParameter("@high", high)
   param(4) = New SqlParameter("@nokia_acc", nokia_acc)
   param(5) = New SqlParameter("@se", se)
   param(6) = New SqlParameter("@se_acc", se_acc)
   param(7) = New SqlParameter("@samsung", samsung)
   param(8) = New SqlParameter("@samsung_acc", samsung_acc)
   param(9) = New SqlParameter("@iphone", iphone)
   param(10) = New SqlParameter("@ipad", ipad)
   param(11) = New SqlParameter("@ipod", ipod)
   param(12) = New SqlParameter("@apple_acc", apple_acc)
   param(13) = New SqlParameter("@acer_laptop", acer_laptop)
   param(14) = New SqlParameter("@acer_desktop", acer_desktop)
   param(15) = New SqlParameter("@acer_lcd", acer_lcd)
   param(16) = New SqlParameter("@acer_projector", acer_projector)
   param(17) = New SqlParameter("@hp_laptop", hp_laptop)
   param(18) = New SqlParameter("@sct_new", sct_new)
   param(19) = New SqlParameter("@sct_renew", sct_renew)
   param(20) = New SqlParameter("@photo_frame", photo_frame)
   param(21) = New SqlParameter("@hard_disk", hard_disk)
   param(22) = New SqlParameter("@dvd_player", dvd_player)
   param(23) = New SqlParameter("@headset", headset)
   param(24) = New SqlParameter("@wireless_speaker", wireless_speaker)
   param(25) = New SqlParameter("@samsung_lcd", samsung_lcd)
   param(26) = New SqlParameter("@zte_modem", zte_modem)
   param(27) = New SqlParameter("@zte_router", zte_router)
   param(28) = New SqlParameter("@play_station3", play_station3)
   param(29) = New SqlParameter("@play_station2", play_station2)
   param(30) = New SqlParameter("@play_station_acc", play_station_acc)
   param(31) = New SqlParameter("@wii_consul", wii_consul)
   param(32) = New SqlParameter("@wii_acc", wii_acc)
   param(33) = New SqlParameter("@xbox", xbox)
   param(34) = New SqlParameter("@xbox_acc", xbox_acc)
   param(35) = New SqlParameter("@recharge_cards", recharge_cards)
   param(36) = New SqlParameter("@internet_cards", internet_cards)
   param(37) = New SqlParameter("@user_code", user_code)

   If (SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_location_target_new", param) > 0) Then
    Return 1
   Else
    Return 0
   End If
  Catch ex As Exception
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Sends, for one location and user, the accessory low quantity and value, the low, med and high
 ''' values, and the accessory quantity and value targets to a single procedure. Returns 1 when rows
 ''' are reported changed, else 0.
 ''' </summary>
 Public Function UpdateTargetNokia(ByVal loc_code As String, ByVal user_code As String, ByVal LowQtyAcc As String, ByVal LowValueAcc As String, ByVal low As String, ByVal med As String, ByVal high As String, ByVal TargetQtyAcc As String, ByVal TargetValueAcc As String) As Integer
  Try
   Dim param(8) As SqlParameter
   param(0) = New SqlParameter("@loc_code", loc_code)
   param(1) = New SqlParameter("@user_code", user_code)
   param(2) = New SqlParameter("@LowQtyAcc", LowQtyAcc)
   param(3) = New SqlParameter("@LowValueAcc", LowValueAcc)
   param(4) = New SqlParameter("@low", low)
   param(5) = New SqlParameter("@med", med)
   param(6) = New SqlParameter("@high", high)
   param(7) = New SqlParameter("@TargetQtyAcc", TargetQtyAcc)
   param(8) = New SqlParameter("@TargetValueAcc", TargetValueAcc)

   If (SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_target_nokia", param) > 0) Then
    Return 1
   Else
    Return 0
   End If
  Catch ex As Exception
   Throw ex
  End Try
 End Function
 ''' <summary>
 ''' Sets one target value for a combination of location, category and brand through
 ''' spr_Update_target_Other, returning 1 or 0 on the same row-count rule.
 ''' </summary>
 Public Function UpdateTargetOther(ByVal loc_code As String, ByVal cat_code As String, ByVal brand_code As String, ByVal target As String, ByVal user_code As String) As Integer
  Try
   Dim param(4) As SqlParameter
   param(0) = New SqlParameter("@loc_code", loc_code)
   param(1) = New SqlParameter("@cat_code", cat_code)
   param(2) = New SqlParameter("@brand_code", brand_code)
   param(3) = New SqlParameter("@target", target)
   param(4) = New SqlParameter("@user_code", user_code)
   If (SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_target_Other", param) > 0) Then
    Return 1
   Else
    Return 0
   End If
  Catch ex As Exception
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Writes to the same int2 and int3 columns as updateShowroomAccMinValues, but only on workshop
 ''' rows (loc_type 'W'): bounceCri goes to int2 and bounceVal to int3. Because the two methods
 ''' filter on different location types, what these columns mean depends on the row's type. Returns
 ''' the number of rows changed, or -1 on any error.
 ''' </summary>
 Public Function updateBounceValues(ByVal bounceCri As String, ByVal loc_code As String, ByVal bounceVal As String) As Integer
  Dim count As Integer
  Try
   Dim strSQL As String = ""
   strSQL = "update tbl_mst_location set int2 = @int2 ,int3 = @int3 where loc_code = @loc_code and loc_type = 'W' "
   Dim param(2) As SqlParameter
   param(0) = New SqlParameter("@loc_code", If(loc_code, ""))
   param(1) = New SqlParameter("@int2", If(bounceCri, ""))
   param(2) = New SqlParameter("@int3", If(bounceVal, ""))
   count = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
  Catch ex As Exception
   count = -1
  End Try
  Return count
 End Function

 ''' <summary>
 ''' Same statement and return rule as updateBounceValues.
 ''' </summary>
 Public Function updateBounceValues2008(ByVal bounceCri As String, ByVal loc_code As String, ByVal bounceVal As String) As Integer
  Dim count As Integer
  Try
   Dim strSQL As String = ""
   strSQL = "update tbl_mst_location set int2 = @int2 ,int3 = @int3 where loc_code = @loc_code and loc_type = 'W' "
   Dim param(2) As SqlParameter
   param(0) = New SqlParameter("@loc_code", If(loc_code, ""))
   param(1) = New SqlParameter("@int2", If(bounceCri, ""))
   param(2) = New SqlParameter("@int3", If(bounceVal, ""))
   count = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
  Catch ex As Exception
   count = -1
  End Try
  Return count
 End Function

 ''' <summary>
 ''' Sets claim for a location of any type. Returns the number of rows changed, 0 for an unknown
 ''' code, and -1 on any error.
 ''' </summary>
 Public Function updateClaimValues(ByVal claim As String, ByVal loc_code As String) As Integer
  Dim count As Integer
  Try
   Dim strSQL As String = ""
   strSQL = "update tbl_mst_location set claim = @claim where loc_code = @loc_code "
   Dim param(1) As SqlParameter
   param(0) = New SqlParameter("@loc_code", If(loc_code, ""))
   param(1) = New SqlParameter("@claim", If(claim, ""))
   count = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
  Catch ex As Exception
   count = -1
  End Try
  Return count
 End Function

 ''' <summary>
 ''' Same statement and return rule as updateClaimValues.
 ''' </summary>
 Public Function updateClaimValues2008(ByVal claim As String, ByVal loc_code As String) As Integer
  Dim count As Integer
  Try
   Dim strSQL As String = ""
   strSQL = "update tbl_mst_location set claim = @claim where loc_code = @loc_code "
   Dim param(1) As SqlParameter
   param(0) = New SqlParameter("@loc_code", If(loc_code, ""))
   param(1) = New SqlParameter("@claim", If(claim, ""))
   count = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
  Catch ex As Exception
   count = -1
  End Try
  Return count
 End Function

End Class
