Imports System.Data.SqlClient
Imports System.Web
Imports System
Imports System.Convert
Imports System.Configuration
Imports Security.com.security.util
Imports Security.com.security.arch

''' <summary>
''' Data access for tool and equipment masters. It covers header rows in tbl_mst_tool_equip_hdr,
''' serial-numbered detail rows in tbl_mst_tool_equip_det and allocation rows in
''' tbl_mst_tool_equip_alloc. Connection strings come from the appSettings key held in
''' Session("DBConnection").
''' </summary>
Public Class clsToolsMasterHandler

  
    ''' <summary>
    ''' Runs once, before the first use of the class, to register its name with SecurityInfo.
    ''' </summary>
    Shared Sub New()
        ' ClsName for Security is initialized once
        SecurityInfo.setClsName("clsToolsMasterHandler")
    End Sub


    ''' <summary>
    ''' Writes a header plus one detail or allocation line through spr_Insert_tbl_mst_tool_equip.
    ''' objHClass.slno_avail decides which of the other two objects is read, so only that one must
    ''' be supplied and the other may be Nothing.
    ''' </summary>
    Public Function InsertData(ByVal objHClass As clsToolsMaster, ByVal ObjDClass As clsToolEquipDet, ByVal ObjAClass As clsToolEquipAlloc) As Boolean

        ' A bound of 16 gives 17 parameters: five header values at 0 to 4 and twelve line values
        ' at 5 to 16, filled by one of the branches below.
        Dim myParams(16) As SqlParameter
        Dim objAuthMgr As New AuthorizationManager
        Try
            myParams(0) = New SqlParameter("@equip_no", objHClass.equip_no)
            myParams(1) = New SqlParameter("@equip_desc", objHClass.equip_desc)
            myParams(2) = New SqlParameter("@slno_avail", objHClass.slno_avail)
            myParams(3) = New SqlParameter("@stk_total", objHClass.stk_total)
            myParams(4) = New SqlParameter("@upd_by", objHClass.upd_by)
            ' Exactly "Y" takes the serial-numbered path. Values come from the detail object, and
            ' line_no and stk_alloc are sent as empty strings.
            If objHClass.slno_avail = "Y" Then
                myParams(5) = New SqlParameter("@equip_slno", ObjDClass.equip_slno)
                myParams(6) = New SqlParameter("@equip_model_no", ObjDClass.equip_model_no)
                myParams(7) = New SqlParameter("@equip_brand", ObjDClass.equip_brand)
                myParams(8) = New SqlParameter("@loc_code", ObjDClass.loc_code)
                myParams(9) = New SqlParameter("@last_calib_dt", ObjDClass.last_calib_dt)
                myParams(10) = New SqlParameter("@calib_due_dt", ObjDClass.calib_due_dt)
                myParams(11) = New SqlParameter("@certf", ObjDClass.certf)
                myParams(12) = New SqlParameter("@tool_user", ObjDClass.tool_user)
                myParams(13) = New SqlParameter("@remarks", ObjDClass.remarks)
                myParams(14) = New SqlParameter("@active", ObjDClass.active)
                myParams(15) = New SqlParameter("@line_no", "")
                myParams(16) = New SqlParameter("@stk_alloc", "")

            Else
                ' Any other slno_avail value, including an empty one, takes the allocation path.
                ' equip_slno is sent as an empty string, and line_no and stk_alloc come from
                ' ObjAClass.
                myParams(5) = New SqlParameter("@equip_slno", "")
                myParams(6) = New SqlParameter("@equip_model_no", ObjAClass.equip_model_no)
                myParams(7) = New SqlParameter("@equip_brand", ObjAClass.equip_brand)
                myParams(8) = New SqlParameter("@loc_code", ObjAClass.loc_code)
                myParams(9) = New SqlParameter("@last_calib_dt", ObjAClass.last_calib_dt)
                myParams(10) = New SqlParameter("@calib_due_dt", ObjAClass.calib_due_dt)
                myParams(11) = New SqlParameter("@certf", ObjAClass.certf)
                myParams(12) = New SqlParameter("@tool_user", ObjAClass.tool_user)
                myParams(13) = New SqlParameter("@remarks", ObjAClass.remarks)
                myParams(14) = New SqlParameter("@active", ObjAClass.active)
                myParams(15) = New SqlParameter("@line_no", ObjAClass.line_no)
                myParams(16) = New SqlParameter("@stk_alloc", ObjAClass.stk_alloc)


            End If

            ' The value returned by ExecuteNonQuery is converted to Boolean, so 0 is False and any
            ' other value is True.
            Dim returnValue As Boolean = SqlHelper.ExecuteNonQuery( _
            System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
            CommandType.StoredProcedure, _
            "spr_Insert_tbl_mst_tool_equip", myParams)
            Return returnValue

        Catch Ex As Exception
            Dim Excep As New fccException
            Dim sMethodName As String
            sMethodName = "InsertData"
            ' Only the method name is passed as context, and then the original exception is
            ' rethrown to the caller.
            Excep.GetErrorMessage(Ex, sMethodName)
            Throw (Ex)
        End Try


    End Function

    ''' <summary>
    ''' Uses the same seventeen-parameter layout and slno_avail branch as InsertData but calls
    ''' spr_Update_tbl_mst_tool_equip. A change to one method's parameter list has to be made in the
    ''' other as well.
    ''' </summary>
    Public Function UpdateData(ByVal objHClass As clsToolsMaster, ByVal ObjDClass As clsToolEquipDet, ByVal ObjAClass As clsToolEquipAlloc) As Boolean

        Dim myParams(16) As SqlParameter
        Dim objAuthMgr As New AuthorizationManager
        Try
            myParams(0) = New SqlParameter("@equip_no", objHClass.equip_no)
            myParams(1) = New SqlParameter("@equip_desc", objHClass.equip_desc)
            myParams(2) = New SqlParameter("@slno_avail", objHClass.slno_avail)
            myParams(3) = New SqlParameter("@stk_total", objHClass.stk_total)
            myParams(4) = New SqlParameter("@upd_by", objHClass.upd_by)
            If objHClass.slno_avail = "Y" Then
                myParams(5) = New SqlParameter("@equip_slno", ObjDClass.equip_slno)
                myParams(6) = New SqlParameter("@equip_model_no", ObjDClass.equip_model_no)
                myParams(7) = New SqlParameter("@equip_brand", ObjDClass.equip_brand)
                myParams(8) = New SqlParameter("@loc_code", ObjDClass.loc_code)
                myParams(9) = New SqlParameter("@last_calib_dt", ObjDClass.last_calib_dt)
                myParams(10) = New SqlParameter("@calib_due_dt", ObjDClass.calib_due_dt)
                myParams(11) = New SqlParameter("@certf", ObjDClass.certf)
                myParams(12) = New SqlParameter("@tool_user", ObjDClass.tool_user)
                myParams(13) = New SqlParameter("@remarks", ObjDClass.remarks)
                myParams(14) = New SqlParameter("@active", ObjDClass.active)
                myParams(15) = New SqlParameter("@line_no", "")
                myParams(16) = New SqlParameter("@stk_alloc", "")

            Else
                myParams(5) = New SqlParameter("@equip_slno", "")
                myParams(6) = New SqlParameter("@equip_model_no", ObjAClass.equip_model_no)
                myParams(7) = New SqlParameter("@equip_brand", ObjAClass.equip_brand)
                myParams(8) = New SqlParameter("@loc_code", ObjAClass.loc_code)
                myParams(9) = New SqlParameter("@last_calib_dt", ObjAClass.last_calib_dt)
                myParams(10) = New SqlParameter("@calib_due_dt", ObjAClass.calib_due_dt)
                myParams(11) = New SqlParameter("@certf", ObjAClass.certf)
                myParams(12) = New SqlParameter("@tool_user", ObjAClass.tool_user)
                myParams(13) = New SqlParameter("@remarks", ObjAClass.remarks)
                myParams(14) = New SqlParameter("@active", ObjAClass.active)
                myParams(15) = New SqlParameter("@line_no", ObjAClass.line_no)
                myParams(16) = New SqlParameter("@stk_alloc", ObjAClass.stk_alloc)


            End If

            Dim returnValue As Boolean = SqlHelper.ExecuteNonQuery( _
                    System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
                    CommandType.StoredProcedure, _
                    "spr_Update_tbl_mst_tool_equip", myParams)
            Return returnValue

        Catch Ex As Exception
            Dim Excep As New fccException
            Dim sMethodName As String
            sMethodName = "UpdateData"
            Excep.GetErrorMessage(Ex, sMethodName)
            Throw (Ex)
        End Try

    End Function

    ''' <summary>
    ''' Fills the passed header object in place for its equip_no, and returns True only if a header
    ''' row was found. Detail and allocation lines are fetched separately by listDetData and
    ''' listAllocData.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsToolsMaster) As Boolean

        Dim sEquipNo As String = objClassData.equip_no
        Dim myParams(0) As SqlParameter
        Dim bolflag As Boolean = False

        SecurityInfo.setMethodName("LoadData")
        SecurityInfo.setClsName("clsToolsMasterHandler")
        Dim objAuthMgr As New AuthorizationManager

        Try

            Dim strSQL As String
            ' Quotes in the code are doubled, so a value such as A'1 is sent as 'A''1'.
            strSQL = "SELECT equip_no,equip_desc,slno_avail,stk_total,upd_by,upd_dt " & _
                     "FROM tbl_mst_tool_equip_hdr WHERE equip_no = '" + Replace(sEquipNo, "'", "''") + "'"

            ' The text is handed to sp_ResSelect as @strSQL, and the columns below are read from
            ' what that procedure returns.
            myParams(0) = New SqlParameter("@strSQL", strSQL)
            Dim objDataReader As SqlDataReader
            objDataReader = SqlHelper.ExecuteReader( _
                            System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
                            CommandType.StoredProcedure, _
                            "sp_ResSelect", myParams)

            Try
            ' This uses If rather than While, so only the first matching row is copied.
            If objDataReader.Read Then

                objClassData.equip_no = objDataReader("equip_no")
                objClassData.equip_desc = objDataReader("equip_desc")
                objClassData.slno_avail = objDataReader("slno_avail")
                objClassData.stk_total = objDataReader("stk_total")
                objClassData.upd_by = objDataReader("upd_by")
                objClassData.upd_dt = objDataReader("upd_dt")

                bolflag = True
            End If
            Finally
                ' The reader is closed in Finally so it is released even if copying a column
                ' throws.
                objDataReader.Close()
            End Try

            Return bolflag

        Catch Ex As Exception
            Dim Excep As New fccException
            Dim sMethodName As String
            sMethodName = "LoadData"
            Excep.GetErrorMessage(Ex, sMethodName)
            Throw (Ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns header rows, optionally narrowed by strSearch, which is appended exactly as given.
    ''' No space or WHERE is added, so the caller passes something like " WHERE stk_total &gt; 0
    ''' ORDER BY equip_no". There is no Catch here, so failures reach the caller without going
    ''' through fccException.
    ''' </summary>
    Public Function listData(Optional ByVal strSearch As String = "") As DataSet

        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsToolsMasterHandler")
        Dim objAuthMgr As New AuthorizationManager

        Dim strSQL As String = "select equip_no,equip_desc,slno_avail,stk_total,upd_by,upd_dt from tbl_mst_tool_equip_hdr"

        If strSearch <> "" Then
            strSQL = strSQL + strSearch
        End If

        Dim myDs As DataSet
        myDs = SqlHelper.ExecuteDataset( _
        System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
                                        CommandType.Text, _
                                        strSQL)
        Return myDs

    End Function

    ''' <summary>
    ''' Lists the serial-numbered detail rows for one equipment code. An unknown code gives a
    ''' DataSet whose first table has no rows.
    ''' </summary>
    Public Function listDetData(ByVal sEquipNo As String) As DataSet

        SecurityInfo.setMethodName("listDetData")
        SecurityInfo.setClsName("clsToolsMasterHandler")
        Dim objAuthMgr As New AuthorizationManager

        Dim strSQL As String = "SELECT equip_no, equip_slno, equip_model_no, equip_brand, loc_code, last_calib_dt, "
        strSQL = strSQL & " calib_due_dt, certf, tool_user, remarks, upd_by, upd_dt, active "
        strSQL = strSQL & " FROM tbl_mst_tool_equip_det WHERE equip_no='" & Replace(sEquipNo, "'", "''") & "'"

        Dim myDs As DataSet
        myDs = SqlHelper.ExecuteDataset( _
        System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
                                        CommandType.Text, _
                                        strSQL)

        Return myDs

    End Function

    ''' <summary>
    ''' Counts header rows with this code. The Object that ExecuteScalar returns is converted to
    ''' Integer on return, so callers test for 0 (absent) or more.
    ''' </summary>
    Public Function CheckExists(ByVal sEquipNo As String) As Integer

        SecurityInfo.setMethodName("CheckExists")
        SecurityInfo.setClsName("clsToolsMasterHandler")
        Dim objAuthMgr As New AuthorizationManager

        Dim strSQL As String = "SELECT COUNT(*) FROM tbl_mst_tool_equip_hdr WHERE equip_no='" & Replace(sEquipNo, "'", "''") & "' "

        Return SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
                                        CommandType.Text, _
                                        strSQL)

    End Function

    ''' <summary>
    ''' Lists the allocation lines for one equipment code, including line_no and stk_alloc, which
    ''' InsertData and UpdateData fill only on the non-serial path.
    ''' </summary>
    Public Function listAllocData(ByVal sEquipNo As String) As DataSet

        SecurityInfo.setMethodName("listAllocData")
        SecurityInfo.setClsName("clsToolsMasterHandler")
        Dim objAuthMgr As New AuthorizationManager

        Dim strSQL As String = "SELECT line_no, equip_no, equip_model_no, equip_brand, loc_code, last_calib_dt, "
        strSQL = strSQL & " calib_due_dt, certf, tool_user, stk_alloc, remarks, upd_by, upd_dt, active "
        strSQL = strSQL & " FROM tbl_mst_tool_equip_alloc WHERE equip_no='" & Replace(sEquipNo, "'", "''") & "'"

        Dim myDs As DataSet
        myDs = SqlHelper.ExecuteDataset( _
        System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
                                        CommandType.Text, _
                                        strSQL)

        Return myDs

    End Function

    ''' <summary>
    ''' Looks up a user name by user code. It returns Nothing when no row matches; otherwise it
    ''' returns the first column of the first row, so with duplicate codes the row the server
    ''' returns first wins.
    ''' </summary>
    Public Function GetUserName(ByVal user_code As String) As String
        Dim myDs As DataSet
        Dim sUserName As String = ""

        Dim strSQL As String = "select user_name from tbl_mst_user where user_code ='" & Replace(user_code, "'", "''") & "'"

        myDs = SqlHelper.ExecuteDataset( _
        System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
        CommandType.Text, _
                        strSQL)

        If myDs.Tables(0).Rows.Count = 0 Then
            Return Nothing
        Else
            sUserName = myDs.Tables(0).Rows(0)(0)
            Return sUserName
        End If

    End Function

End Class
