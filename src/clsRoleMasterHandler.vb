' Provides data access for user-management roles, role-to-location links, parent-to-stock links
' and date settings in tbl_mst_ranges, with each method running one stored procedure or one SQL
' statement through SqlHelper. InsertData uses SqlHelper.m_CONNECTIONSTRING, while every other
' method looks up its connection string at call time, so those methods need a live web request
' whose session holds "DBConnection". Methods with a Try block pass any exception to
' fccException.GetErrorMessage with a short label and then throw it again. GetAllLocationData
' lists locations that InsertLocationData can add and GetLocationData reads back, and
' GetAllSpareParts, InsertParentData and GetParents work the same way for tbl_mst_Parents.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI

''' <summary>
''' Declares no fields, so one instance holds no state between calls.
''' </summary>
Public Class clsRoleMasterHandler

    '-----------------------------------------------------------------------------------------------------------------------------------------
    '---- to insert data to the table.
    '-----------------------------------------------------------------------------------------------------------------------------------------

    'insert query for the table
    Public Function InsertData(ByVal objDClass As clsRoleMaster) As Boolean
        ' The bound 2 gives three slots, indexes 0 to 2, one for each stored procedure argument.
        Dim arParamList(2) As SqlParameter
        Try
            arParamList(0) = New SqlParameter("@role_name", objDClass.role_name)
            arParamList(1) = New SqlParameter("@created_by", objDClass.created_by)
            arParamList(2) = New SqlParameter("@upd_by", objDClass.upd_by)
            Dim intRowAffected As Integer
            ' This call alone uses the shared SqlHelper.m_CONNECTIONSTRING rather than the
            ' session-selected setting that the other methods use.
            intRowAffected = SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.StoredProcedure, "spr_Insert_tbl_umt_role", arParamList)

            ' The Integer count converts to Boolean, so any nonzero count (1, for example) returns
            ' True, while 0 skips the Return and the function ends with its default value of
            ' False.
            If (intRowAffected) Then Return True

        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "InsertData"
            objep.GetErrorMessage(ex, strMessage)
            ' Throwing again after logging means the caller still sees the failure and never gets
            ' False for a database error.
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Has no As clause, so it returns Object, which holds the raw affected-row count rather than a
    ''' Boolean.
    ''' </summary>
    Public Function InsertLocationData(ByVal sUserCode As String, ByVal sLocID As String)
        Dim arParamList(1) As SqlParameter
        Try
            arParamList(0) = New SqlParameter("@UserCode", sUserCode)
            arParamList(1) = New SqlParameter("@LocID", sLocID)

            Dim intRowAffected As Object
            ' The session value "DBConnection" is used as a key into application settings, and
            ' that setting is the connection string; if the session entry is missing, ToString on
            ' Nothing throws, and the Catch block handles that error.
            intRowAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_umt_location", arParamList)

            ' Returns the count that the procedure reports, boxed as Object, so callers have to
            ' convert it themselves.
            Return intRowAffected
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "Insert"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs an UPDATE rather than an insert: it overwrites range1, range2, given_value and
    ''' description on the tbl_mst_ranges row keyed 'disDate', storing the four strings exactly as
    ''' given.
    ''' </summary>
    Public Function InsertStartDateFordis(ByVal day As String, ByVal month As String, ByVal year As String, ByVal duration As String)
        Dim arParamList(1) As SqlParameter
        Try
            ' Only the type_code literal and the column list differ among the four range methods;
            ' if no row has this key, nothing changes and no error is raised.
            Dim str As String = "update tbl_mst_ranges set range1=@range1,range2=@range2,given_value=@given_value,description=@description  where type_code='disDate'"

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, str, New SqlParameter("@range1", day), New SqlParameter("@range2", month), New SqlParameter("@given_value", year), New SqlParameter("@description", duration))

            ' Returns 0 whether one row or none was updated, so a caller cannot tell whether the
            ' 'disDate' row exists.
            Return 0
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "Insert"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same as InsertStartDateFordis, but writes to the row keyed 'Interval'.
    ''' </summary>
    Public Function InsertStartDateForStudy(ByVal day As String, ByVal month As String, ByVal year As String, ByVal duration As String)
        Dim arParamList(1) As SqlParameter
        Try
            Dim str As String = "update tbl_mst_ranges set range1=@range1,range2=@range2,given_value=@given_value,description=@description  where type_code='Interval'"

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, str, New SqlParameter("@range1", day), New SqlParameter("@range2", month), New SqlParameter("@given_value", year), New SqlParameter("@description", duration))

            Return 0
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "Insert"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes only range1, range2 and given_value to the 'SerCommFrom' row and leaves its
    ''' description untouched.
    ''' </summary>
    Public Function InsertStartDateForBounse(ByVal day As String, ByVal month As String, ByVal year As String)
        Dim arParamList(1) As SqlParameter
        Try
            Dim str As String = "update tbl_mst_ranges set range1=@range1,range2=@range2,given_value=@given_value  where type_code='SerCommFrom'"

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, str, New SqlParameter("@range1", day), New SqlParameter("@range2", month), New SqlParameter("@given_value", year))

            Return 0
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "Insert"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works as the counterpart to InsertStartDateForBounse and writes the same three columns to
    ''' the 'SerCommTo' row.
    ''' </summary>
    Public Function InsertEndDateForBounse(ByVal day As String, ByVal month As String, ByVal year As String)
        Dim arParamList(1) As SqlParameter
        Try
            Dim str As String = "update tbl_mst_ranges set range1=@range1,range2=@range2,given_value=@given_value  where type_code='SerCommTo'"

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, str, New SqlParameter("@range1", day), New SqlParameter("@range2", month), New SqlParameter("@given_value", year))

            Return 0
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "Insert"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Links a stock code to a parent through spr_Insert_tbl_mst_Parents. After the link is made,
    ''' GetAllSpareParts no longer lists that stock code.
    ''' </summary>
    Public Function InsertParentData(ByVal sParent As String, ByVal sEqStkCode As String)
        Dim arParamList(1) As SqlParameter
        Try
            arParamList(0) = New SqlParameter("@Parent", sParent)
            arParamList(1) = New SqlParameter("@EqStkCode", sEqStkCode)

            Dim intRowAffected As Object
            intRowAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_mst_Parents", arParamList)

            Return intRowAffected
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "Insert"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The inner join returns only location codes found in both tables, each paired with its name
    ''' from tbl_mst_location.
    ''' </summary>
    Public Function GetLocationData() As DataSet
        Dim strSQL As String = ""

        Try
            ' loc_code is qualified because both joined tables have that column, and an
            ' unqualified name would make the query fail as ambiguous.
            strSQL = "SELECT loc_name,tbl_umt_location.loc_code"
            strSQL = strSQL & " FROM tbl_umt_location inner join tbl_mst_location on tbl_umt_location.loc_code  = tbl_mst_location.loc_code"
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "Insert"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stk_code and parent rows for one parent value, matched exactly.
    ''' </summary>
    Public Function GetStkCodeByParent(ByVal parent As String) As DataSet
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT stk_code,parent"
            strSQL = strSQL & " FROM tbl_mst_Parents where parent=@parent"
            Dim ds As DataSet
            ' If() swaps a Nothing argument for an empty string, so the parameter always carries a
            ' value and then matches only rows whose parent is empty.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@parent", If(parent, "")))
            Return ds
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "select"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Lists active locations of type 'W' that have no row yet in tbl_umt_location, which are the
    ''' candidates for InsertLocationData.
    ''' </summary>
    Public Function GetAllLocationData() As DataSet
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT loc_name,loc_code"
            strSQL = strSQL & " from tbl_mst_location where loc_type='W' and active='Y' and "
            ' Under SQL NOT IN rules, a single NULL loc_code in tbl_umt_location would make this
            ' condition match no rows, and the list would come back empty.
            strSQL = strSQL & " loc_code not in (select loc_code  FROM tbl_umt_location )"

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "Insert"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists active stock items with cat_code '02' that no parent has claimed, sorted by stk_code;
    ''' select * means the returned columns follow the tbl_mst_stock definition.
    ''' </summary>
    Public Function GetAllSpareParts() As DataSet
        Dim strSQL As String = ""

        Try
            strSQL = "select * from tbl_mst_stock where cat_code='02' and active='Y' " _
                        & " and stk_code not in (select stk_code from tbl_mst_Parents) order by stk_code"

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "Insert"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns every parent link, sorted by parent, with all the table's columns.
    ''' </summary>
    Public Function GetParents() As DataSet
        Dim strSQL As String = ""

        Try
            strSQL = "select * from tbl_mst_Parents order by parent"

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "Insert"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function
    '-----------------------------------------------------------------------------------------------------------------------------------------
    '---- to delete data from the table.
    '-----------------------------------------------------------------------------------------------------------------------------------------

    Public Function DeleteData(ByVal objDClass As clsRoleMaster) As String
        ' Uses two slots: the role id as input and @message as output.
        Dim arParamList(1) As SqlParameter

        Try
            arParamList(0) = New SqlParameter("@role_id", objDClass.role_id)
            ' Size 10 caps the message that the procedure can return at 10 characters.
            arParamList(1) = New SqlParameter("@message", SqlDbType.VarChar, 10)
            arParamList(1).Direction = ParameterDirection.Output
            ' @message is only filled once this call has finished, so its Value has to be read
            ' afterwards.
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Delete_tbl_umt_role", arParamList)
            'spr_Delete_tbl_umt_role stored procedure returns the message from Foreign key Voilation 
            Dim suppDelete As String = arParamList(1).Value.ToString

            ' An empty result means no message came back; a NULL output reads as DBNull, whose
            ' ToString gives an empty string.
            Return suppDelete


        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = " :- Deleting User Management Role "
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------
    '---- to update data to the table.
    '-----------------------------------------------------------------------------------------------------------------------------------------

    Public Function UpdateData(ByVal objDClass As clsRoleMaster) As Boolean
        ' Sends the role id, the new name and the updating user to spr_Update_tbl_umt_role.
        Dim arParamList(2) As SqlParameter
        Try
            arParamList(0) = New SqlParameter("@role_id", objDClass.role_id)
            arParamList(1) = New SqlParameter("@role_name", objDClass.role_name)
            arParamList(2) = New SqlParameter("@upd_by", objDClass.upd_by)

            Dim intRowAffected As Integer
            intRowAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_umt_role", arParamList)
            ' Converts the count to a result the same way InsertData does: nonzero returns True,
            ' and 0 falls through to the default False.
            If (intRowAffected) Then Return True
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "UpdateData"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------
    '---- to read Appropriate Data from the database
    '-----------------------------------------------------------------------------------------------------------------------------------------

    Public Function LoadData(ByRef objClassData As clsRoleMaster) As Boolean
        ' objClassData is the input (its role_id) and also the output, because the matching row's
        ' fields are written back onto it.
        Dim varid As Integer = objClassData.role_id()
        Dim arParamList(0) As SqlParameter
        Dim drResult As SqlDataReader = Nothing
        Dim strSQL As String

        Try
            strSQL = "SELECT role_id,role_name,upd_dt "
            strSQL = strSQL & "FROM tbl_umt_role "
            ' varid is an Integer, so the concatenated text is plain digits; role_id 7, for
            ' example, gives "WHERE role_id = 7".
            strSQL = strSQL & "WHERE role_id = " & varid
            ' The whole statement goes into the single @strSQL argument of sp_ResSelect, and the
            ' reader consumes whatever result set that procedure returns.
            arParamList(0) = New SqlParameter("@strSQL", strSQL)
            drResult = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", arParamList)
            ' Only the first row is read; if there is no row, objClassData keeps its earlier
            ' values.
            If (drResult.Read()) Then

                objClassData.role_id = drResult("role_id")
                objClassData.role_name = drResult("role_name")
                objClassData.upd_dt = drResult("upd_dt")

            End If
            ' Returns True whether or not a row was found, so callers have to check the object's
            ' fields to tell the two cases apart.
            Return True
        Catch ex As Exception
            Dim strMessage As String
            Dim objep As New fccException
            strMessage = "LoadData"
            objep.GetErrorMessage(ex, strMessage)
            Throw ex
        Finally
            ' Closes the reader on both success and failure; the Nothing check covers the case
            ' where ExecuteReader threw before assigning it.
            If drResult IsNot Nothing Then drResult.Close()
        End Try

    End Function

    ''' <summary>
    ''' Has no Try block, so database errors reach the caller without going through fccException.
    ''' </summary>
    Public Function listData() As Data.DataSet
        Dim ds As DataSet
        Dim strSQL As String = "select role_ID,role_name,upd_dt from tbl_umt_role order by role_name"

        ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Return ds
    End Function

    ''' <summary>
    ''' Returns the active users assigned to one role, with code, name and creation date, sorted by
    ''' user name.
    ''' </summary>
    Public Function roleUsers(ByVal role_id As String) As Data.DataSet
        Dim ds As Data.DataSet
        Dim sb As New System.Text.StringBuilder

        sb.Append(" select  userRole.user_code , ")
        ' The appended vbTab is only whitespace inside the SQL text and does not change the query.
        sb.Append(" usr.user_name ," & vbTab)
        sb.Append(" usr.created_dt ")
        sb.Append(" from  tbl_umt_user_role userRole inner join ")
        sb.Append(" tbl_mst_user usr on (userrole.user_code = usr.user_code) inner join ")
        sb.Append(" tbl_umt_role role on (role.role_id = userRole.role_id) ")
        sb.Append(" where(role.role_id = @role_id) ")
        sb.Append("   and usr.active = 'Y' ")
        sb.Append(" order by user_name ")

        ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sb.ToString, New SqlParameter("@role_id", role_id))

        Return ds
    End Function

    ''' <summary>
    ''' Returns the id and name of every role linked to one functionality id, sorted by role name,
    ''' with no error handler.
    ''' </summary>
    Public Function functionRoles(ByVal fn_id As String) As Data.DataSet
        Dim ds As Data.DataSet
        Dim sb As New System.Text.StringBuilder

        sb.Append(" select role.role_id , role.role_name ")
        sb.Append(" from " & vbTab & "tbl_umt_role_functionality fn inner join ")
        sb.Append(" tbl_umt_role role on (role.role_id = fn.role_id) ")
        sb.Append(" where fn_id = @fn_id order by role_name ")

        ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sb.ToString, New SqlParameter("@fn_id", fn_id))
        Return ds
    End Function
End Class
