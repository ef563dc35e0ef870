Imports System.Web

Public Class clsHelpDesk

    ''' <summary>
    ''' Wraps a string as a SQL parameter for the text commands in this class. A null argument
    ''' becomes an empty string, so the column receives '' rather than NULL and the parameter is
    ''' never left without a value.
    ''' </summary>
    Private Shared Function SqlParam(ByVal name As String, ByVal value As String) As SqlClient.SqlParameter
        Return New SqlClient.SqlParameter(name, If(value, ""))
    End Function

    ''' <summary>
    ''' Builds a parameter for columns where a blank entry must be stored as NULL. Empty text,
    ''' whitespace-only text, and the word "null" in any letter case with any surrounding spaces all
    ''' map to DBNull.Value.
    ''' </summary>
    Private Shared Function SqlValueParam(ByVal name As String, ByVal value As String) As SqlClient.SqlParameter
        ' OrElse stops before value.Trim() runs when value is Nothing, so a null argument takes
        ' the DBNull branch instead of throwing. Example: " NULL " trims to "NULL", matches
        ' ignoring case, and is bound as DBNull.
        If String.IsNullOrWhiteSpace(value) OrElse String.Equals(value.Trim(), "null", StringComparison.OrdinalIgnoreCase) Then
            Return New SqlClient.SqlParameter(name, DBNull.Value)
        End If
        ' Any other value is bound trimmed, so " 12 " is stored as "12".
        Return New SqlClient.SqlParameter(name, value.Trim())
    End Function

    ''' <summary>
    ''' Adds an action type whose id is computed on the server as one more than the current highest
    ''' action_id. The method returns whatever SqlHelper.ExecuteNonQuery reports for the batch.
    ''' </summary>
    Public Function AddActionType(ByVal action_desc As String) As Integer
        Try
            Dim str As String = ""
            ' isnull turns the max of an empty table into 0, so the first action type gets id 1.
            ' With ids 1, 2 and 5 present, the next id is 6, so gaps are not refilled.
            str = " declare @maxId as integer select @maxId = isnull(max(action_id),0)+ 1 from tbl_help_action_type "
            ' Both statements share one command text so the declared @maxId is still in scope for
            ' the insert. Running them as two separate calls would lose the variable.
            str = str & " insert into tbl_help_action_type (action_id,action_desc) values (@maxId ,@action_desc)"

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@action_desc", action_desc)}
            ' The connection string is read from appSettings under the key held in
            ' Session("DBConnection"), so every method here needs a live HttpContext with that
            ' session entry. If the entry is missing, ToString on Nothing throws, and the catch
            ' below records and rethrows the error.
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            ' Every method that logs uses this block: the exception goes to
            ' fccException.GetErrorMessage with a fixed label and is then thrown again, so callers
            ' still receive the failure after it is recorded.
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Appends a note to a request's message thread. created_dt comes from the server clock through
    ''' getdate(), not from the caller. GetNotesList and GetNotesList2 read these rows back newest
    ''' first.
    ''' </summary>
    Public Function AddNote(ByVal req_id As String, ByVal user_code As String, ByVal message As String) As Integer
        Try
            Dim str As String = ""
            str &= " insert into tbl_help_req_message (req_id,created_dt,created_by,message) values (@req_id,getdate(),@user_code,@message)"

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@req_id", req_id), SqlParam("@user_code", user_code), SqlParam("@message", message)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts a white-board task with a server-set created_dt. closed_dt is not written, so the
    ''' new row counts as open in GetTaskByUser until UpdateTask stamps it.
    ''' </summary>
    Public Function AddNewTask(ByVal text As String, ByVal loc_code As String, ByVal created_by As String, ByVal created_for As String, ByVal dep As String, ByVal task_code As Integer, ByVal percentage As Double, ByVal notes As String) As Integer
        Try

            Dim str As String = ""
            str &= " insert into tbl_help_white_board ([text],[loc_code],[created_by],[created_dt],[created_for],[dep],[task_code],[Percentage],[notes] ) values (@text,@loc_code,@created_by,getdate(),@created_for,@dep,@task_code,@percentage,@notes)"

            ' task_code and percentage are value types that cannot be Nothing, so they are bound
            ' directly rather than through SqlParam. Each string argument gets '' in place of a
            ' null.
            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@text", text), SqlParam("@loc_code", loc_code), SqlParam("@created_by", created_by), SqlParam("@created_for", created_for), SqlParam("@dep", dep), New SqlClient.SqlParameter("@task_code", task_code), New SqlClient.SqlParameter("@percentage", percentage), SqlParam("@notes", notes)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns department_head for the given department through ExecuteScalar, which yields the
    ''' first column of the first row. With no As clause the result is typed Object, and callers
    ''' must allow for no matching department.
    ''' </summary>
    Public Function GetDeptHead(ByVal department_id As String)
        Try
            Dim str As String = "select department_head from hr_department where department_id=@department_id"
            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@department_id", department_id)}
            Return SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks up the department_id recorded for a user in tbl_mst_user_department. If the user has
    ''' several rows, only the first row the server returns is used. The result is typed Object for
    ''' the same reason as GetDeptHead.
    ''' </summary>
    Public Function GetDept(ByVal user_code As String)
        Try
            Dim str As String = "select department_id from [tbl_mst_user_department] where user_code=@user_code ;"
            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@user_code", user_code)}
            Return SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Replaces a white-board task's text and stamps closed_dt with the current time. This removes
    ''' the task from GetTaskByUser, which lists open tasks only, and makes it eligible for the
    ''' eight-day window in GetEmployeesTasks.
    ''' </summary>
    Public Function UpdateTask(ByVal text As String, ByVal taskID As String) As Integer
        Try
            Dim str As String = ""
            ' The row is matched on req_id; the taskID parameter carries that req_id value.
            str &= " update tbl_help_white_board set [text]=@text,[closed_dt]=getdate() where req_id=@taskID"

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@text", text), SqlParam("@taskID", taskID)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Changes only the Percentage column. The value arrives as a string and is bound as text,
    ''' leaving any conversion to a number to SQL Server.
    ''' </summary>
    Public Function UpdateTaskPercentage(ByVal percentage As String, ByVal taskID As String) As Integer
        Try
            Dim str As String = ""
            str &= " update tbl_help_white_board set Percentage=@percentage where req_id=@taskID"

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@percentage", percentage), SqlParam("@taskID", taskID)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists every column of the tasks a user created that are still open, meaning their closed_dt
    ''' is null.
    ''' </summary>
    Public Function GetTaskByUser(ByVal user_code As String) As DataSet
        Try
            Dim str As String = ""
            str &= "select * from tbl_help_white_board where created_by=@user_code and closed_dt is null"
            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@user_code", user_code)}
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Gives a department head the tasks created by members of the department they lead. Only tasks
    ''' closed within the last eight days are included, ordered most recently closed first.
    ''' </summary>
    Public Function GetEmployeesTasks(ByVal user_code As String) As DataSet
        Try
            Dim str As String = ""
            ' The aliases ID and for rename req_id and the recipient's user name. The creator's
            ' name keeps the column name user_name.
            str &= " select u.user_name,bb.req_id [ID],[text],bb.created_dt,closed_dt,u2.user_name [for],dep,Percentage,bb.notes "
            str &= " from tbl_help_white_board bb inner join tbl_mst_user u on bb.created_by=u.user_code"
            ' Both user joins are inner joins, so a task whose creator or recipient has no
            ' tbl_mst_user row is left out.
            str &= " inner join tbl_mst_user u2 on bb.created_for=u2.user_code"
            str &= " where bb.created_by in "
            ' The innermost select finds the department headed by @user_code, and the outer select
            ' lists its members. The = comparison needs at most one such department; a head of two
            ' departments makes SQL Server raise an error, which is recorded and rethrown.
            str &= " (select user_code from tbl_mst_user_department where department_id=(select department_id from hr_department where department_head=@user_code))"
            ' Subtracting 8 from GETDATE() moves back eight days at the current time of day, so a
            ' task closed eight days and one hour ago is excluded. Open tasks have a null
            ' closed_dt, which never satisfies >=, so they are excluded too.
            str &= " and closed_dt >= GETDATE()-8"
            str &= "order by closed_dt desc"

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@user_code", user_code)}
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the user has a tbl_mst_user_department row with department_id equal to 1.
    ''' It runs the query and checks whether the result holds any row.
    ''' </summary>
    Public Function UserIsIT(ByVal user_code As String) As Boolean
        Try
            Dim str As String = ""
            str &= "select * from tbl_mst_user_department where user_code=@user_code and department_id=1"
            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@user_code", user_code)}
            Dim result As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
            ' The three tests check for a DataSet, then a table, then a row in that table. Any row
            ' counts, whatever its contents.
            Return Not (result Is Nothing) And Not (result.Tables.Count = 0) And Not (result.Tables(0).Rows.Count = 0)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the user's rows from tbl_help_tasks as a DataSet, unchanged.
    ''' </summary>
    Public Function UserTasks(ByVal user_code As String) As DataSet
        Try
            Dim str As String = ""
            str &= "select * from [tbl_help_tasks] where user_code=@user_code"
            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@user_code", user_code)}
            Dim result As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)

            Return result
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches one white-board task by req_id. An unknown id yields a table with no rows rather
    ''' than an error.
    ''' </summary>
    Public Function GetTaskByID(ByVal taskID As String) As DataSet
        Try
            Dim str As String = ""
            str &= "select * from tbl_help_white_board where req_id=@taskID"

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@taskID", taskID)}
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function
    Public Function AddObjectType(ByVal cat_desc As String) As Integer
        Try
            Dim str As String = ""
            str = " declare @maxId as integer select @maxId = isnull(max(cat_id),0)+ 1 from tbl_help_object_type "
            str = str & " insert into tbl_help_object_type (cat_id,cat_desc) values (@maxId ,@cat_desc)"

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@cat_desc", cat_desc)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Opens a new request in one batch. It computes the next req_id, inserts the request with
    ''' status 1, and writes the first status-history row under the same id with login set to
    ''' getdate().
    ''' </summary>
    Public Function AddInitialRequest(ByVal problem As String, ByVal priority As String, ByVal object_type As String, ByVal object_slno As String, ByVal user_code As String, ByVal user_name As String, ByVal loc_code As String, ByVal action_type As String) As Integer
        Try

            Dim str As String

            ' Example: with req_id values 1 to 40 present, @maxId becomes 41, and both inserts
            ' below use it. This shared id is what links the request to its history row.
            str = " declare @maxId as integer select @maxId = isnull(max(req_id),0) + 1 from tbl_help_request "
            str &= " insert into tbl_help_request (req_id,creator_desc,priority,object_type,object_slno,status,loc_code,created_by,created_dt,action_type) values (@maxId,@problem,@priority,@object_type,@object_slno,1,@loc_code,@user_code,getDate(),@action_type) "
            ' This history row gets no logout. Each later transition method closes open rows by
            ' setting logout where it is null and then inserts one new row, so after any of them
            ' the request has exactly one open row. The comment text appends @user_name; a null
            ' name arrives as '' and the text ends after 'by '.
            str &= " insert into tbl_help_req_status (req_id,status,status_name,login,user_code,status_comment) values (@maxId,1,'Request Initialized',getdate(),@user_code,'Request Initialized by ' + @user_name) "

            ' object_type goes through SqlValueParam, so a blank or "null" choice is stored as
            ' NULL. The left join to tbl_help_object_type in the search queries still returns such
            ' requests. The other values store '' when null.
            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@problem", problem), SqlParam("@priority", priority), SqlValueParam("@object_type", object_type), SqlParam("@object_slno", object_slno), SqlParam("@loc_code", loc_code), SqlParam("@user_code", user_code), SqlParam("@action_type", action_type), SqlParam("@user_name", user_name)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the stored procedure spr_help_my_emp_requests with the user code and both date strings,
    ''' each date first passed through clsCommonFunctions.InvertDateMonth. The DataSet holds
    ''' whatever the procedure selects.
    ''' </summary>
    Public Function ReportMyEmpRequests(ByVal userCode As String, ByVal fromDate As String, ByVal toDate As String) As DataSet
        Try

            Dim spParam(2) As SqlClient.SqlParameter
            spParam(0) = New SqlClient.SqlParameter("@usercode", userCode)
            spParam(1) = New SqlClient.SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(fromDate))
            spParam(2) = New SqlClient.SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(toDate))

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_help_my_emp_requests", spParam)

        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Adds an inventory object, building the column list at run time. user_code and loc_code are
    ''' written only when non-empty; otherwise the columns are left out of the insert entirely.
    ''' </summary>
    Public Function AddObject(ByVal obj_slno As String, ByVal pur_ord_no As String, ByVal price As String, ByVal specifications As String, ByVal name As String, ByVal type As String, ByVal loc_code As String, ByVal place As String, ByVal user_code As String, ByVal manufacture_slno As String) As Integer
        Try

            Dim str As String

            str = ""
            ' In VB a Nothing string compares equal to "", so both a null and an empty price
            ' become "0" before binding.
            If price = "" Then
                price = "0"
            End If

            Dim strFields As String = " insert into tbl_help_inventory_object (obj_slno,manufacture_slno,pur_ord_no,price,specifications,name,type,place"
            Dim strVals As String = " (@obj_slno,@manufacture_slno,@pur_ord_no,@price,@specifications,@name,@type,@place"
            ' Each optional column is appended to strFields and its parameter to strVals in the
            ' same step, keeping the two lists aligned. Example: with user_code "" and loc_code
            ' "L1", the text ends "place,loc_code) values (…,@place,@loc_code )".
            If user_code <> "" Then
                strFields &= ",user_code"
                strVals &= ",@user_code"
            End If
            If loc_code <> "" Then
                strFields &= ",loc_code"
                strVals &= ",@loc_code"
            End If

            str = strFields & ") values " & strVals & " ) "

            ' All ten parameters are supplied even when the text omits user_code or loc_code. SQL
            ' Server accepts parameters that the command text never references.
            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@obj_slno", obj_slno), SqlParam("@manufacture_slno", manufacture_slno), SqlParam("@pur_ord_no", pur_ord_no), SqlParam("@price", price), SqlParam("@specifications", specifications), SqlParam("@name", name), SqlParam("@type", type), SqlParam("@place", place), SqlParam("@user_code", user_code), SqlParam("@loc_code", loc_code)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns all action types sorted by description.
    ''' </summary>
    Public Function GetActionsList() As DataSet
        Try
            Dim str As String = ""
            str = " select * from tbl_help_action_type order by action_desc "

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns every task template ordered by temp_id.
    ''' </summary>
    Public Function GetTemplates() As DataSet
        Try
            Dim str As String = ""
            str = " select * from tbl_help_task_template order by temp_id "

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists one template's checklist items and adds a constant checked value 'N' and an empty
    ''' checked_by. This gives the result the same columns GetRequestCheckList returns for a request
    ''' with nothing ticked.
    ''' </summary>
    Public Function GetTemplateCheckList(ByVal temp_id As String) As DataSet
        Try
            Dim str As String = ""
            str = "  select template.temp_id,seq_no,check_item,'N' checked,'' checked_by from tbl_help_task_template template inner join tbl_help_task_template_list list on (template.temp_id = list.temp_id) where template.temp_id = @temp_id order by template.temp_id  "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@temp_id", temp_id)}
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns status ids and names ordered by id. The numbers written by the transition methods
    ''' below (2, 3, 5, 6, 7, 8 and 14) are matched against status_id by the inner join in the
    ''' search queries.
    ''' </summary>
    Public Function GetStatusList() As DataSet
        Try
            Dim str As String = ""
            str = " select status_id,status from tbl_help_status order by status_id "

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns all object types sorted by cat_desc.
    ''' </summary>
    Public Function GetObjectsList() As DataSet
        Try
            Dim str As String = ""
            str = " select * from tbl_help_object_type order by cat_desc "

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a request's checklist from the template linked through request.temp_id, one row per
    ''' template item. The left join to tbl_help_request_check_list picks up the checked and
    ''' checked_by values CheckItem stored.
    ''' </summary>
    Public Function GetRequestCheckList(ByVal req_id As String) As DataSet
        Try

            Dim str As String = ""
            ' isnull supplies 'N' and '' for items with no stored row, so an item looks the same
            ' whether it was never ticked or UnCheckItem deleted its row. The inner join on
            ' temp_id means a request whose temp_id is NULL returns no rows at all.
            str = " select  request.req_id," & _
                  "	request.temp_id ," & _
                  "	tempList.seq_no," & _
                  "	tempList.check_item," & _
                  "	isnull(list.checked,'N') checked," & _
                  "	isnull(list.checked_by,'') checked_by  " & _
                  "from  tbl_help_request request inner join " & _
                  "	tbl_help_task_template_list tempList on (request.temp_id = tempList.temp_id) left outer join" & _
                  "	tbl_help_request_check_list list on (request.req_id = list.req_id and list.seq_no = tempList.seq_no) " & _
                  "where request.req_id = @req_id "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@req_id", req_id)}
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns all raw columns of a request's notes, newest first.
    ''' </summary>
    Public Function GetNotesList(ByVal req_id As String) As DataSet
        Try

            Dim str As String = ""
            str = " select * from tbl_help_req_message where req_id = @req_id order by created_dt desc"

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@req_id", req_id)}
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a request's notes with the author's user_name, newest first. The inner join drops
    ''' notes whose author has no tbl_mst_user row.
    ''' </summary>
    Public Function GetNotesList2(ByVal req_id As String) As DataSet
        Try

            Dim str As String = ""
            ' created_dt is converted to varchar and cut with substring starting at 0 for length
            ' 20. Because SQL Server counts the nonexistent position 0 toward the length, this
            ' keeps the first 19 characters as text. Ordering uses note.created_dt, the original
            ' datetime, so the sort stays chronological.
            str &= " select req_id , substring(convert(varchar(50),note.created_dt),0,20)created_dt , note.created_by , usr.user_name , message "
            str &= "from tbl_help_req_message note inner join tbl_mst_user usr "
            str &= "on (note.created_by = usr.user_code) "
            str &= "where req_id = @req_id  "
            str &= "order by note.created_dt desc "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@req_id", req_id)}
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists the requests raised against one inventory object, newest first. The inner join means
    ''' an object with no requests, or an unknown serial, gives an empty table.
    ''' </summary>
    Public Function GetObjectHistory(ByVal obj_slno As String) As DataSet
        Try

            Dim str As String = ""
            str = " select  object.obj_slno , " & _
                  "request.creator_desc , " & _
                  "request.created_dt " & _
                  "from tbl_help_inventory_object object inner join tbl_help_request request on (request.object_slno = object.obj_slno) " & _
                  "where object.obj_slno = @obj_slno " & _
                  "order by created_dt desc "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@obj_slno", obj_slno)}
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns inventory objects with their location and user names. The left joins keep objects
    ''' that have no location or user and leave those name columns null.
    ''' </summary>
    Public Function SearchObjects(ByVal search As String) As DataSet
        Try

            Dim str As String = " select object.obj_slno,object.manufacture_slno, object.pur_ord_no,object.price,object.specifications,object.name,object.type,object.loc_code,object.place,object.user_code,location.loc_name,usr.user_name from tbl_help_inventory_object object left outer join tbl_mst_location location on (location.loc_code = object.loc_code) left outer join tbl_mst_user usr on (usr.user_code = object.user_code) "
            ' The search argument is appended as SQL text after "where 1 = 1". An empty string
            ' returns every object, and any filter must begin with its own leading space and an
            ' AND or OR connector.
            str = str & " where 1 = 1 " & search

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns requests with their status, type, action, creator, assignee, object and location.
    ''' Rows are filtered by caller-supplied SQL and ordered by priority, then newest first within
    ''' each priority.
    ''' </summary>
    Public Function SearchRequests(ByVal search As String) As DataSet
        Try

            Dim str As String = ""
            ' request.assigned_desc is aliased assigner_desc, so that result column holds
            ' assigned_desc. Both user joins produce a user_name column, and real_start_dt and
            ' real_end_dt are selected twice. DataAdapter.Fill gives the duplicates numbered names
            ' such as user_name1, so callers must read those names or use column positions.
            str &= " select request.req_id, request.created_dt, request.created_by, " & _
                  "request.creator_desc, request.priority, request.status, request.object_type, request.action_type, request.expected_start_dt, request.expected_end_dt, " & _
                  "request.expected_consumed_time, request.assigned_user, request.assigned_desc as assigner_desc/*, request.assigner_desc*/, request.FAQ, request.object_slno, request.cost_center, " & _
                  "request.loc_code, request.temp_id, request.real_start_dt, request.real_end_dt/**/,status.status status_name,type.cat_desc,actionType.action_desc,creator.user_name,assigned.user_name,object.obj_slno,location.loc_name ,request.real_start_dt , request.real_end_dt	"
            str &= "  from  tbl_help_request          request    inner join "
            ' The status join is the only inner join, so a request whose status has no
            ' tbl_help_status row is not returned. Every other lookup is optional and leaves nulls
            ' when it finds no match.
            str &= "        tbl_help_status           status     on (request.status = status.status_id) left outer join "
            str &= "        tbl_help_object_type      type       on (request.object_type = type.cat_id) left outer join "
            str &= "        tbl_help_action_type      actionType on (actionType.action_id = request.action_type) left outer join "
            str &= "        tbl_mst_user              creator    on (creator.user_code = request.created_by) left outer join "
            str &= "        tbl_mst_user              assigned   on (assigned.user_code = request.assigned_user) left outer join "
            str &= "        tbl_help_inventory_object object     on (object.obj_slno = request.object_slno) left outer join "
            str &= "        tbl_mst_location          location   on (location.loc_code = request.loc_code) "
            ' As in SearchObjects, search is SQL text appended after (1 = 1) and must start with
            ' AND or OR. An empty string returns all requests.
            str &= "  where (1 = 1) " & search
            str &= "  order by request.priority , request.created_dt desc"

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same joins as SearchRequests but returns every request column through request.*.
    ''' The creator's name is aliased c_name so it does not clash with the assignee's user_name, and
    ''' rows are ordered oldest first.
    ''' </summary>
    Public Function SearchRequests2(ByVal search As String) As DataSet
        Try

            Dim str As String = ""
            str &= " select request.*,status.status status_name,type.cat_desc,actionType.action_desc,creator.user_name  c_name ,assigned.user_name,object.obj_slno,location.loc_name	"
            str &= " from  tbl_help_request        request    inner join "
            str &= "    tbl_help_status           status     on (request.status = status.status_id) left outer join "
            str &= "    tbl_help_object_type      type       on (request.object_type = type.cat_id) left outer join "
            str &= "    tbl_help_action_type      actionType on (actionType.action_id = request.action_type) left outer join "
            str &= "    tbl_mst_user              creator    on (creator.user_code = request.created_by) left outer join "
            str &= "    tbl_mst_user              assigned   on (assigned.user_code = request.assigned_user) left outer join "
            str &= "    tbl_help_inventory_object object     on (object.obj_slno = request.object_slno) left outer join "
            str &= "    tbl_mst_location          location   on (location.loc_code = request.loc_code) "
            str &= " where (1 = 1)   " & search
            str &= " order by request.created_dt "

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Like SearchRequests2, but it excludes status 3, which RefuseRequest writes, and status 8,
    ''' which AgreeTask and both AssignRequestForUser methods write. It then applies the caller's
    ''' filter and lists newest first.
    ''' </summary>
    Public Function SearchRequestsStatus(ByVal search As String) As DataSet
        Try

            Dim str As String = ""
            str &= " select request.*,status.status status_name,type.cat_desc,actionType.action_desc,creator.user_name  c_name ,assigned.user_name,object.obj_slno,location.loc_name	"
            str &= " from  tbl_help_request        request    inner join "
            str &= "    tbl_help_status           status     on (request.status = status.status_id) left outer join "
            str &= "    tbl_help_object_type      type       on (request.object_type = type.cat_id) left outer join "
            str &= "    tbl_help_action_type      actionType on (actionType.action_id = request.action_type) left outer join "
            str &= "    tbl_mst_user              creator    on (creator.user_code = request.created_by) left outer join "
            str &= "    tbl_mst_user              assigned   on (assigned.user_code = request.assigned_user) left outer join "
            str &= "    tbl_help_inventory_object object     on (object.obj_slno = request.object_slno) left outer join "
            str &= "    tbl_mst_location          location   on (location.loc_code = request.loc_code) "
            ' The caller's text follows the status filter's closing parenthesis directly, so it
            ' needs its own leading space and connector, for example " and request.priority = 1".
            str &= " where (1 = 1) and (status.status_id not in (3,8))" & search
            str &= " order by request.created_dt desc"

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists each distinct creator of at least one request with their user name, sorted by name.
    ''' The inner join drops creators with no user row.
    ''' </summary>
    Public Function GetCreatorList() As DataSet
        Try

            Dim str As String = ""
            str &= " select distinct r.created_by , u.user_name from tbl_help_request r  "
            str &= " inner join tbl_mst_user u   "
            str &= " on (u.user_code = r.created_by)  "
            str &= " order by u.user_name  "

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Records the actual start and end of work on a request. Both date strings pass through
    ''' clsCommonFunctions.InvertDateMonth and are bound as text, so SQL Server converts them to the
    ''' column type during the update.
    ''' </summary>
    Public Function AddRealDate(ByVal req_id As String, ByVal real_start_dt As String, ByVal real_end_dt As String) As Integer
        Try

            Dim str As String = ""

            Dim real_start_dt2 As String = clsCommonFunctions.InvertDateMonth(real_start_dt)
            Dim real_end_dt2 As String = clsCommonFunctions.InvertDateMonth(real_end_dt)

            str &= " Update tbl_help_request  "
            str &= " Set  real_start_dt = @real_start_dt , "
            str &= " real_end_dt = @real_end_dt  "
            str &= " where req_id = @req_id  "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@real_start_dt", real_start_dt2), SqlParam("@real_end_dt", real_end_dt2), SqlParam("@req_id", req_id)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the gp_code and gp_desc rows of tbl_mst_group whose gp_code_def is 'obj'. On error it
    ''' rethrows without passing the exception to fccException.
    ''' </summary>
    Public Function GetObjectList() As DataSet

        Try

            Dim str As String = ""

            str = "select gp_code , gp_desc from tbl_mst_group where gp_code_def ='obj' "

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored details of one inventory object. isnull turns a missing loc_code into '',
    ''' the same empty string AddObject and UpdateObject receive when there is no location.
    ''' </summary>
    Public Function GetObjectData(ByVal obj_slno As String) As DataSet
        Try

            Dim str As String = ""

            str = " select object.obj_slno , " & _
                  "object.pur_ord_no , " & _
                  "object.price , " & _
                  "object.specifications , " & _
                  "object.name , " & _
                  "object.type , " & _
                  "isnull(object.loc_code,'') loc_code , " & _
                  "object.place , " & _
                  "object.user_code " & _
                  "from tbl_help_inventory_object object " & _
                  "where obj_slno = @obj_slno"

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@obj_slno", obj_slno)}
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Overwrites an inventory object's details, matched by obj_slno. A null or empty price is
    ''' stored as "0", as in AddObject.
    ''' </summary>
    Public Function UpdateObject(ByVal obj_slno As String, ByVal pur_ord_no As String, ByVal price As String, ByVal specifications As String, ByVal name As String, ByVal type As String, ByVal loc_code As String, ByVal place As String, ByVal user_code As String, ByVal manufacture_slno As String) As Integer
        Try

            Dim str As String

            str = ""
            If price = "" Then
                price = "0"
            End If

            ' A non-empty user_code selects the text that also sets user_code; an empty one leaves
            ' the stored user unchanged. loc_code is written in both texts, so an empty value
            ' replaces the stored location with ''.
            If user_code <> "" Then
                str = " update tbl_help_inventory_object set pur_ord_no = @pur_ord_no,manufacture_slno = @manufacture_slno, price = @price,specifications = @specifications,name = @name,type = @type,loc_code = @loc_code,place = @place,user_code = @user_code where obj_slno = @obj_slno"
            Else
                str = " update tbl_help_inventory_object set pur_ord_no = @pur_ord_no,manufacture_slno = @manufacture_slno, price = @price,specifications = @specifications,name = @name,type = @type,loc_code = @loc_code,place = @place where obj_slno = @obj_slno"
            End If

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@pur_ord_no", pur_ord_no), SqlParam("@manufacture_slno", manufacture_slno), SqlParam("@price", price), SqlParam("@specifications", specifications), SqlParam("@name", name), SqlParam("@type", type), SqlParam("@loc_code", loc_code), SqlParam("@place", place), SqlParam("@user_code", user_code), SqlParam("@obj_slno", obj_slno)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Refuses a request in one batch. It sets status 3, records the refusing user as
    ''' assigned_user, closes the open history row, and opens a 'refused' row.
    ''' </summary>
    Public Function RefuseRequest(ByVal req_no As String, ByVal user_code As String) As Integer
        Try

            Dim str As String

            str = " Update tbl_help_request set status = 3 ,assigned_user = @user_code where req_id = @req_no"

            ' Stamping logout on rows where it is null closes the previous status period before
            ' the new row is inserted. Running the insert first would close the new row in the
            ' same update.
            str = str & " Update tbl_help_req_status set logout = getdate() where req_id = @req_no and logout is null "
            str = str & " Insert into tbl_help_req_status (req_id,status,status_name,login,user_code,status_comment) values (@req_no,3,'refused',getdate(),@user_code,'Request Refused') "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@req_no", req_no), SqlParam("@user_code", user_code)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Accepts and assigns a request in one batch. It overwrites the description, priority, object,
    ''' expected dates, assignee, assigner_desc and template, sets status 2, and moves the history
    ''' to an 'Accepted and Assigned' row.
    ''' </summary>
    Public Function AssignRequest(ByVal req_no As String, ByVal creator_desc As String, ByVal priority As String, ByVal object_type As String, ByVal object_slno As String, ByVal expected_start_dt As String, ByVal expected_end_dt As String, ByVal assigned_to As String, ByVal assigner_desc As String, ByVal user_code As String, ByVal temp_id As String) As Integer
        Try

            Dim str As String = ""

            ' convert(datetime, …) parses the date strings on the server after
            ' clsCommonFunctions.InvertDateMonth has processed them. The stored value therefore
            ' depends on the text that function returns and on the session's date settings.
            str = " Update tbl_help_request set status = 2,creator_desc = @creator_desc,priority = @priority,object_type = @object_type,object_slno = @object_slno,expected_start_dt = convert(datetime,@expected_start_dt),expected_end_dt = convert(datetime,@expected_end_dt), assigned_user = @assigned_to,assigner_desc = @assigner_desc,temp_id = @temp_id where req_id = @req_no"

            str = str & " Update tbl_help_req_status set logout = getdate() where req_id = @req_no and logout is null "
            str = str & " Insert into tbl_help_req_status (req_id,status,status_name,login,user_code,status_comment) values (@req_no,2,'Accepted and Assigned',getdate(),@user_code,'Request Accepted & Assigned') "

            ' object_type and temp_id use SqlValueParam, so a blank template becomes NULL.
            ' GetRequestCheckList then returns no checklist for that request.
            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@creator_desc", creator_desc), SqlParam("@priority", priority), SqlValueParam("@object_type", object_type), SqlParam("@object_slno", object_slno), SqlParam("@expected_start_dt", clsCommonFunctions.InvertDateMonth(expected_start_dt)), SqlParam("@expected_end_dt", clsCommonFunctions.InvertDateMonth(expected_end_dt)), SqlParam("@assigned_to", assigned_to), SqlParam("@assigner_desc", assigner_desc), SqlValueParam("@temp_id", temp_id), SqlParam("@req_no", req_no), SqlParam("@user_code", user_code)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates a request directly in status 8 ('Task Agreed'), skipping statuses 1 and 2. It takes
    ''' the next req_id the same way AddInitialRequest does and writes a single open history row
    ''' under created_by.
    ''' </summary>
    Public Function AssignRequestForUser(ByVal created_by As String, ByVal creator_desc As String, ByVal priority As String, ByVal object_type As String, ByVal expected_start_dt As String, ByVal expected_end_dt As String, ByVal assigned_user As String, ByVal assigned_desc As String, ByVal assigner_desc As String, ByVal object_slno As String, ByVal loc_code As String, ByVal temp_id As String) As Integer
        Try

            Dim str As String = ""
            str &= " declare @maxId as integer select @maxId = isnull(max(req_id),0) + 1 from tbl_help_request "
            ' Unlike AssignRequest, this insert fills assigned_desc and assigner_desc as separate
            ' columns and leaves action_type unset.
            str &= " insert into tbl_help_request (req_id,created_dt,created_by,creator_desc,priority,status,object_type,expected_start_dt,expected_end_dt,assigned_user,assigned_desc,assigner_desc,object_slno,loc_code,temp_id) values (@maxId,getdate(),@created_by,@creator_desc,@priority,8,@object_type,convert(datetime,@expected_start_dt),convert(datetime,@expected_end_dt),@assigned_user,@assigned_desc,@assigner_desc,@object_slno,@loc_code,@temp_id) "

            str &= " Insert into tbl_help_req_status (req_id,status,status_name,login,user_code,status_comment) values (@maxId,8,'Task Agreed',getdate(),@created_by,'Request Assigned And Completed for user') "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@created_by", created_by), SqlParam("@creator_desc", creator_desc), SqlParam("@priority", priority), SqlValueParam("@object_type", object_type), SqlParam("@expected_start_dt", clsCommonFunctions.InvertDateMonth(expected_start_dt)), SqlParam("@expected_end_dt", clsCommonFunctions.InvertDateMonth(expected_end_dt)), SqlParam("@assigned_user", assigned_user), SqlParam("@assigned_desc", assigned_desc), SqlParam("@assigner_desc", assigner_desc), SqlParam("@object_slno", object_slno), SqlParam("@loc_code", loc_code), SqlValueParam("@temp_id", temp_id)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same as AssignRequestForUser plus an action_type column. action_type goes through SqlParam,
    ''' so a blank value is stored as '' rather than NULL, unlike object_type and temp_id.
    ''' </summary>
    Public Function AssignRequestForUser2(ByVal created_by As String, ByVal creator_desc As String, ByVal priority As String, ByVal object_type As String, ByVal action_type As String, ByVal expected_start_dt As String, ByVal expected_end_dt As String, ByVal assigned_user As String, ByVal assigned_desc As String, ByVal assigner_desc As String, ByVal object_slno As String, ByVal loc_code As String, ByVal temp_id As String) As Integer
        Try

            Dim str As String = ""
            str &= " declare @maxId as integer select @maxId = isnull(max(req_id),0) + 1 from tbl_help_request "
            str &= " insert into tbl_help_request (req_id,created_dt,created_by,creator_desc,priority,status,object_type,action_type,expected_start_dt,expected_end_dt,assigned_user,assigned_desc,assigner_desc,object_slno,loc_code,temp_id) values (@maxId,getdate(),@created_by,@creator_desc,@priority,8,@object_type,@action_type,convert(datetime,@expected_start_dt),convert(datetime,@expected_end_dt),@assigned_user,@assigned_desc,@assigner_desc,@object_slno,@loc_code,@temp_id) "

            str &= " Insert into tbl_help_req_status (req_id,status,status_name,login,user_code,status_comment) values (@maxId,8,'Task Agreed',getdate(),@created_by,'Request Assigned And Completed for user') "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@created_by", created_by), SqlParam("@creator_desc", creator_desc), SqlParam("@priority", priority), SqlValueParam("@object_type", object_type), SqlParam("@action_type", action_type), SqlParam("@expected_start_dt", clsCommonFunctions.InvertDateMonth(expected_start_dt)), SqlParam("@expected_end_dt", clsCommonFunctions.InvertDateMonth(expected_end_dt)), SqlParam("@assigned_user", assigned_user), SqlParam("@assigned_desc", assigned_desc), SqlParam("@assigner_desc", assigner_desc), SqlParam("@object_slno", object_slno), SqlParam("@loc_code", loc_code), SqlValueParam("@temp_id", temp_id)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Marks a request completed with status 5 and stores the given text in assigned_desc. It
    ''' overwrites expected_end_dt with the current time, then moves the history to a 'Task
    ''' Completed' row.
    ''' </summary>
    Public Function CompleteRequest(ByVal req_no As String, ByVal assigned_desc As String, ByVal user_code As String) As Integer
        Try

            Dim str As String = ""
            str = " Update tbl_help_request set status = 5,assigned_desc = @assigned_desc,expected_end_dt= getdate() where req_id = @req_no"

            str = str & " Update tbl_help_req_status set logout = getdate() where req_id = @req_no and logout is null "
            str = str & " Insert into tbl_help_req_status (req_id,status,status_name,login,user_code,status_comment) values (@req_no,5,'Task Completed',getdate(),@user_code,'Task Completed') "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@assigned_desc", assigned_desc), SqlParam("@req_no", req_no), SqlParam("@user_code", user_code)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sets status 8 when the requester agrees, closes the open history row, and opens a 'Final
    ''' Agree' row credited to user_code. Requests in status 8 then drop out of
    ''' SearchRequestsStatus.
    ''' </summary>
    Public Function AgreeTask(ByVal req_no As String, ByVal user_code As String) As Integer
        Try

            Dim str As String = ""
            str = str & " Update tbl_help_request set status = 8 where req_id = @req_no"

            str = str & " Update tbl_help_req_status set logout = getdate() where req_id = @req_no and logout is null "
            str = str & " Insert into tbl_help_req_status (req_id,status,status_name,login,user_code,status_comment) values (@req_no,8,'Final Agree',getdate(),@user_code,'Task Agreed By The Requestor') "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@req_no", req_no), SqlParam("@user_code", user_code)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The counterpart of AgreeTask: sets status 14 and opens a 'Final disAgree' history row.
    ''' SearchRequestsStatus does not exclude status 14, so these requests stay in that list.
    ''' </summary>
    Public Function DisAgreeTask(ByVal req_no As String, ByVal user_code As String) As Integer
        Try

            Dim str As String = ""
            str = str & " Update tbl_help_request set status = 14 where req_id = @req_no"

            str = str & " Update tbl_help_req_status set logout = getdate() where req_id = @req_no and logout is null "
            str = str & " Insert into tbl_help_req_status (req_id,status,status_name,login,user_code,status_comment) values (@req_no,14,'Final disAgree',getdate(),@user_code,'Task disAgreed By The Requestor') "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@req_no", req_no), SqlParam("@user_code", user_code)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sets status 6, stores the given text in assigned_desc, and moves the history to a 'Task
    ''' Declined' row.
    ''' </summary>
    Public Function DeclineRequest(ByVal req_no As String, ByVal assigned_desc As String, ByVal user_code As String) As Integer
        Try

            Dim str As String = ""
            str = " Update tbl_help_request set status = 6,assigned_desc = @assigned_desc where req_id = @req_no"

            str = str & " Update tbl_help_req_status set logout = getdate() where req_id = @req_no and logout is null "
            str = str & " Insert into tbl_help_req_status (req_id,status,status_name,login,user_code,status_comment) values (@req_no,6,'Task Declined',getdate(),@user_code,'Task Declined') "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@assigned_desc", assigned_desc), SqlParam("@req_no", req_no), SqlParam("@user_code", user_code)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sets status 7 and moves the history to a 'Task Closed' row. No other request column changes.
    ''' </summary>
    Public Function CloseRequest(ByVal req_no As String, ByVal user_code As String) As Integer
        Try

            Dim str As String = ""
            str = str & " Update tbl_help_request set status = 7 where req_id = @req_no"

            str = str & " Update tbl_help_req_status set logout = getdate() where req_id = @req_no and logout is null "
            str = str & " Insert into tbl_help_req_status (req_id,status,status_name,login,user_code,status_comment) values (@req_no,7,'Task Closed',getdate(),@user_code,'Task Closed') "

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@req_no", req_no), SqlParam("@user_code", user_code)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Ticks a checklist item by inserting a (req_id, seq_no) row only when none exists. A repeated
    ''' call for the same item inserts nothing, so the first checked_by is kept.
    ''' </summary>
    Public Function CheckItem(ByVal req_no As String, ByVal seq_no As String, ByVal checked As String, ByVal user_code As String) As Integer
        Try

            Dim str As String = ""
            ' The if not exists guard controls only the single insert statement that follows it in
            ' the batch.
            str = " if not exists(select * from tbl_help_request_check_list where seq_no = @seq_no and req_id = @req_no ) "
            str = str & " insert into tbl_help_request_check_list (req_id,seq_no,checked,checked_by) values (@req_no,@seq_no,@checked,@user_code)"

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@seq_no", seq_no), SqlParam("@req_no", req_no), SqlParam("@checked", checked), SqlParam("@user_code", user_code)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unticks an item by deleting its (req_id, seq_no) row, after which GetRequestCheckList
    ''' reports it as 'N' again. When no row exists, the guard skips the delete and nothing changes.
    ''' </summary>
    Public Function UnCheckItem(ByVal req_no As String, ByVal seq_no As String, ByVal checked As String, ByVal user_code As String) As Integer
        Try

            Dim str As String = ""
            str = " if exists(select * from tbl_help_request_check_list where seq_no = @seq_no and req_id = @req_no ) "
            str = str & " delete from tbl_help_request_check_list where seq_no = @seq_no and req_id = @req_no"

            Dim spParam() As SqlClient.SqlParameter = {SqlParam("@seq_no", seq_no), SqlParam("@req_no", req_no)}
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, spParam)
        Catch ex As Exception
            Dim objFccException As New fccException
            objFccException.ErrorNumber = ""
            Dim strFunctionName As String = " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb"
            objFccException.GetErrorMessage(ex, strFunctionName)

            Throw ex
        End Try
    End Function

End Class
