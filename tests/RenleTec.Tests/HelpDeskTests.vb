Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Rows the help desk reads that no job of clsHelpDesk writes (users, departments, groups,
''' locations, task templates): parameterised inserts in the session's database.
''' </summary>
Friend Module HelpDeskRows

    Sub Insert(ByVal table As String, ByVal columns As String, ByVal ParamArray values() As Object)
        Dim names As New List(Of String)
        Dim parameters As New List(Of SqlParameter)
        For i As Integer = 0 To values.Length - 1
            names.Add("@p" & i)
            parameters.Add(New SqlParameter("@p" & i, values(i)))
        Next
        ' The session value "DBConnection" is used as the key of an appSettings entry, and that
        ' entry holds the connection string. This works only inside Harness.Run, where
        ' HttpContext.Current is set and Session_Start has run; elsewhere the Session lookup
        ' fails.
        SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, _
            "insert into " & table & " (" & columns & ") values (" & String.Join(",", names) & ")", parameters.ToArray())
    End Sub

    ''' <summary>
    ''' Every user gets the name "Name of " plus its code, which is the text later assertions expect
    ''' in the user_name, creator_name and c_name columns.
    ''' </summary>
    Sub AddUsers(ByVal ParamArray codes() As String)
        For Each code As String In codes
            Insert("tbl_mst_user", "user_code,user_name", code, "Name of " & code)
        Next
    End Sub

    ''' <summary>The one request whose description is given, as the inquiry pages find it.</summary>
    Function Request(ByVal creator_desc As String) As DataRow
        ' The description is quoted by hand into the where clause, so it must hold no apostrophe.
        ' The database is deployed once and shared by every test, so each test prefixes its
        ' descriptions with its own code (HDW, HDR, HDI…) so that exactly one row matches. If
        ' nothing matches, Rows(0) throws.
        Return New clsHelpDesk().SearchRequests2(" and request.creator_desc = '" & creator_desc & "'").Tables(0).Rows(0)
    End Function

    ''' <summary>A date as the pages send it: d/m/yyyy.</summary>
    Function PageDate(ByVal value As Date) As String
        ' The invariant culture makes the slashes literal whatever the thread culture is. For
        ' example, 7 March 2014 gives "7/3/2014", with day and month unpadded.
        Return value.ToString("d/M/yyyy", CultureInfo.InvariantCulture)
    End Function

End Module

Public Class HelpDeskLookupTests

    ''' <summary>
    ''' Rows from other tests and any seeded rows share these tables, so every check first filters
    ''' on the "HDL" prefix.
    ''' </summary>
    <Fact>
    Public Sub AddsAndListsActionAndObjectTypesStatusesAndObjectGroups()
        ' This runs before Run because the deployment state belongs to Harness in the test's own
        ' domain, not to the body's application domain.
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim desk As New clsHelpDesk
                        ' Each add is expected to return 1.
                        Assert.Equal(1, desk.AddActionType("HDL repair"))
                        Assert.Equal(1, desk.AddActionType("HDL install"))
                        Assert.Equal(1, desk.AddObjectType("HDL printer"))
                        Assert.Equal(1, desk.AddObjectType("HDL laptop"))
                        Dim actions As DataRow() = desk.GetActionsList().Tables(0).Select().Where(Function(r) CStr(r("action_desc")).StartsWith("HDL ")).ToArray()
                        Assert.Equal(New Object() {"HDL install", "HDL repair"}, actions.Select(Function(r) r("action_desc")).ToArray())
                        Assert.Equal(CInt(actions(1)("action_id")) + 1, CInt(actions(0)("action_id")))
                        Dim objects As DataRow() = desk.GetObjectsList().Tables(0).Select().Where(Function(r) CStr(r("cat_desc")).StartsWith("HDL ")).ToArray()
                        Assert.Equal(New Object() {"HDL laptop", "HDL printer"}, objects.Select(Function(r) r("cat_desc")).ToArray())
                        Assert.Equal(CInt(objects(1)("cat_id")) + 1, CInt(objects(0)("cat_id")))

                        Dim statuses As DataTable = desk.GetStatusList().Tables(0)
                        ' The exact status ids and their order are pinned: 4 and 9 to 13 are not
                        ' in the list. Row 0 is the initial status.
                        Assert.Equal(New Object() {1, 2, 3, 5, 6, 7, 8, 14}, statuses.Select().Select(Function(r) r("status_id")).ToArray())
                        Assert.Equal("Request Initialized", statuses.Rows(0)("status"))

                        ' Two groups are tagged "obj" and one "brd". GetObjectList is expected to
                        ' return only the "obj" groups, sorted here by gp_code so that HDLPC comes
                        ' before HDLPR.
                        HelpDeskRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "obj", "HDLPC", "Desktop PC")
                        HelpDeskRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "obj", "HDLPR", "Printer")
                        HelpDeskRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "brd", "HDLXX", "Not an object")
                        Dim groups As DataRow() = desk.GetObjectList().Tables(0).Select("gp_code like 'HDL%'", "gp_code")
                        Assert.Equal(New Object() {"Desktop PC", "Printer"}, groups.Select(Function(r) r("gp_desc")).ToArray())
                    End Sub)
    End Sub

End Class

Public Class HelpDeskWorkflowTests

    <Fact>
    Public Sub RequestIsOpenedAssignedCompletedAgreedAndClosed()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        HelpDeskRows.AddUsers("HDW_USER", "HDW_IT")
                        Dim desk As New clsHelpDesk
                        Assert.Equal(2, desk.AddInitialRequest("HDW printer jams", "1", "null", "", "HDW_USER", "Name of HDW_USER", "", "1"))
                        Dim request As DataRow = HelpDeskRows.Request("HDW printer jams")
                        Dim id As String = CStr(request("req_id"))
                        Assert.Equal("Request Initialized", request("status_name"))
                        Assert.True(IsDBNull(request("object_type")))

                        ' Each step updates the request, closes the open status row and opens its own
                        Assert.Equal(3, desk.AssignRequest(id, "HDW printer jams", "2", "", "", "07/03/2014", "15/03/2014", "HDW_IT", "replace the roller", "HDW_IT", ""))
                        request = HelpDeskRows.Request("HDW printer jams")
                        Assert.Equal("Accepted and Assigned", request("status_name"))
                        Assert.Equal("HDW_IT", request("assigned_user"))
                        Assert.Equal("replace the roller", request("assigner_desc"))
                        Assert.Equal(#3/7/2014#, request("expected_start_dt"))
                        Assert.Equal(#3/15/2014#, request("expected_end_dt"))
                        ' Completion and the real dates are separate calls. AddRealDate returns 1
                        ' and accepts unpadded day-first text: "9/3/2014" is 9 March.
                        Assert.Equal(3, desk.CompleteRequest(id, "roller replaced", "HDW_IT"))
                        Assert.Equal(1, desk.AddRealDate(id, "7/3/2014", "9/3/2014"))
                        request = HelpDeskRows.Request("HDW printer jams")
                        Assert.Equal("Task Completed", request("status_name"))
                        Assert.Equal("roller replaced", request("assigned_desc"))
                        Assert.Equal(#3/7/2014#, request("real_start_dt"))
                        Assert.Equal(#3/9/2014#, request("real_end_dt"))
                        ' Agreeing and closing are both done by the requesting user, and each is a
                        ' status step returning 3.
                        Assert.Equal(3, desk.AgreeTask(id, "HDW_USER"))
                        Assert.Equal("Task Agreed", HelpDeskRows.Request("HDW printer jams")("status_name"))
                        Assert.Equal(3, desk.CloseRequest(id, "HDW_USER"))
                        Assert.Equal("Task Closed", HelpDeskRows.Request("HDW printer jams")("status_name"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub RefusedDeclinedDisagreedAndDirectlyAgreedRequests()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        HelpDeskRows.AddUsers("HDR_USER", "HDR_IT")
                        Dim desk As New clsHelpDesk
                        desk.AddInitialRequest("HDR refuse me", "1", "", "", "HDR_USER", "Name of HDR_USER", "", "1")
                        desk.AddInitialRequest("HDR decline me", "1", "", "", "HDR_USER", "Name of HDR_USER", "", "1")
                        Assert.Equal(3, desk.RefuseRequest(CStr(HelpDeskRows.Request("HDR refuse me")("req_id")), "HDR_IT"))
                        Assert.Equal(3, desk.DeclineRequest(CStr(HelpDeskRows.Request("HDR decline me")("req_id")), "no spare part", "HDR_IT"))
                        Assert.Equal(3, desk.DisAgreeTask(CStr(HelpDeskRows.Request("HDR decline me")("req_id")), "HDR_USER"))
                        Assert.Equal(2, desk.AssignRequestForUser("HDR_IT", "HDR new mouse", "3", "", "15/03/2014", "15/03/2014", "HDR_USER", "given", "mouse", "", "", ""))
                        Assert.Equal(2, desk.AssignRequestForUser2("HDR_IT", "HDR new cable", "3", "", "1", "15/03/2014", "15/03/2014", "HDR_USER", "given", "cable", "", "", ""))

                        Dim refused As DataRow = HelpDeskRows.Request("HDR refuse me")
                        Assert.Equal("Refused", refused("status_name"))
                        Assert.Equal("HDR_IT", refused("assigned_user"))
                        Assert.Equal("Final disAgree", HelpDeskRows.Request("HDR decline me")("status_name"))
                        Assert.Equal("no spare part", HelpDeskRows.Request("HDR decline me")("assigned_desc"))
                        Dim mouse As DataRow = HelpDeskRows.Request("HDR new mouse")
                        Assert.Equal("Task Agreed", mouse("status_name"))
                        Assert.True(IsDBNull(mouse("action_type")))
                        Assert.Equal(#3/15/2014#, mouse("expected_end_dt"))
                        Dim cable As DataRow = HelpDeskRows.Request("HDR new cable")
                        Assert.Equal("Task Agreed", cable("status_name"))
                        Assert.Equal(1, cable("action_type"))
                        Assert.Equal(#3/15/2014#, cable("expected_start_dt"))
                        Assert.Equal("HDR_USER", cable("assigned_user"))
                        Assert.Equal("HDR_IT", cable("created_by"))
                        ' HDR_USER created two requests but appears once, so the creator list has
                        ' one row per creator.
                        Assert.Equal(New Object() {"HDR_IT", "HDR_USER"}, desk.GetCreatorList().Tables(0).Select("created_by like 'HDR%'", "created_by").Select(Function(r) r("created_by")).ToArray())
                    End Sub)
    End Sub

End Class

Public Class HelpDeskInquiryTests

    <Fact>
    Public Sub ReportsTheRequestsOfMyEmployeesAndSearchesOpenRequests()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        HelpDeskRows.AddUsers("HDI_HEAD", "HDI_EMP1", "HDI_EMP2", "HDI_OTHER")
                        ' Department 1711 is headed by HDI_HEAD and has HDI_EMP1 and HDI_EMP2 as
                        ' members; HDI_OTHER stays outside it.
                        HelpDeskRows.Insert("hr_department", "department_id,department_head,department_name", 1711, "HDI_HEAD", "Sales")
                        HelpDeskRows.Insert("tbl_mst_user_department", "user_code,department_id", "HDI_EMP1", 1711)
                        HelpDeskRows.Insert("tbl_mst_user_department", "user_code,department_id", "HDI_EMP2", 1711)
                        Dim desk As New clsHelpDesk
                        desk.AddInitialRequest("HDI screen broken", "1", "", "", "HDI_EMP1", "Name of HDI_EMP1", "", "1")
                        desk.AddInitialRequest("HDI no mail", "2", "", "", "HDI_EMP2", "Name of HDI_EMP2", "", "1")
                        desk.AddInitialRequest("HDI not mine", "1", "", "", "HDI_OTHER", "Name of HDI_OTHER", "", "1")
                        ' This request is created by an outsider but assigned to HDI_EMP1, so the
                        ' head's report is expected to include it.
                        desk.AssignRequestForUser("HDI_OTHER", "HDI given to me", "1", "", "03/07/2014", "03/07/2014", "HDI_EMP1", "", "", "", "", "")

                        ' The window runs from yesterday to today. The report is expected to hold
                        ' the three requests tied to department members, by creator or by
                        ' assignee, and to leave out "HDI not mine".
                        Dim report As DataTable = desk.ReportMyEmpRequests("HDI_HEAD", HelpDeskRows.PageDate(Today.AddDays(-1)), HelpDeskRows.PageDate(Today)).Tables(0)
                        Assert.Equal(New Object() {"HDI given to me", "HDI no mail", "HDI screen broken"}, report.Select("", "creator_desc").Select(Function(r) r("creator_desc")).ToArray())
                        Assert.Equal("Name of HDI_EMP2", report.Select("creator_desc = 'HDI no mail'")(0)("creator_name"))
                        ' A window that ends yesterday returns no rows, which shows that the
                        ' report filters on the request's date.
                        Assert.Equal(0, desk.ReportMyEmpRequests("HDI_HEAD", HelpDeskRows.PageDate(Today.AddDays(-9)), HelpDeskRows.PageDate(Today.AddDays(-1))).Tables(0).Rows.Count)

                        ' The open-requests search leaves out refused (3) and agreed (8) requests
                        desk.RefuseRequest(CStr(HelpDeskRows.Request("HDI no mail")("req_id")), "HDI_HEAD")
                        ' "HDI given to me" was created already agreed, and "HDI no mail" has just
                        ' been refused, so only two requests remain.
                        Dim open As DataTable = desk.SearchRequestsStatus(" and request.creator_desc like 'HDI%'").Tables(0)
                        Assert.Equal(New Object() {"HDI not mine", "HDI screen broken"}, open.Select("", "creator_desc").Select(Function(r) r("creator_desc")).ToArray())
                        ' c_name carries the creator's name in this search.
                        Assert.Equal("Name of HDI_OTHER", open.Select("creator_desc = 'HDI not mine'")(0)("c_name"))
                        ' SearchRequests applies no status filter, so all four HDI requests come
                        ' back.
                        Dim all As DataTable = desk.SearchRequests(" and request.creator_desc like 'HDI%'").Tables(0)
                        Assert.Equal(4, all.Rows.Count)
                        ' user_name1 holds the assignee's name, not the creator's: this request
                        ' was created by HDI_OTHER.
                        Assert.Equal("Name of HDI_EMP1", all.Select("creator_desc = 'HDI given to me'")(0)("user_name1"))
                    End Sub)
    End Sub

End Class

Public Class HelpDeskNotesTests

    <Fact>
    Public Sub AddsNotesToARequestAndListsThem()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        HelpDeskRows.AddUsers("HDN_USER", "HDN_IT")
                        Dim desk As New clsHelpDesk
                        desk.AddInitialRequest("HDN no network", "1", "", "", "HDN_USER", "Name of HDN_USER", "", "1")
                        Dim id As String = CStr(HelpDeskRows.Request("HDN no network")("req_id"))
                        ' Notes from both users attach to the same request, and each AddNote is
                        ' expected to return 1.
                        Assert.Equal(1, desk.AddNote(id, "HDN_USER", "cable unplugged?"))
                        Assert.Equal(1, desk.AddNote(id, "HDN_IT", "switch port replaced"))

                        ' GetNotesList returns created_dt as a date. GetNotesList2 adds user_name
                        ' and returns created_dt as text.
                        Dim notes As DataTable = desk.GetNotesList(id).Tables(0)
                        Assert.Equal(New Object() {"cable unplugged?", "switch port replaced"}, notes.Select("", "message").Select(Function(r) r("message")).ToArray())
                        Dim notes2 As DataTable = desk.GetNotesList2(id).Tables(0)
                        Dim note As DataRow = notes2.Select("created_by = 'HDN_IT'")(0)
                        Assert.Equal("Name of HDN_IT", note("user_name"))
                        Assert.Equal("switch port replaced", note("message"))
                        ' created_dt comes as text, in SQL Server's default style: "Mar  7 2014  1:05PM"
                        Dim at As Date = notes.Select("created_by = 'HDN_IT'")(0)("created_dt")
                        ' The text is rebuilt from the date of the same note. The month
                        ' abbreviation comes first, then the day right-aligned in two characters,
                        ' the year, and the hour on a 12-hour clock right-aligned in two
                        ' characters. 0 and 12 both become 12. Minutes and AM/PM follow, and
                        ' seconds are dropped. For example, 13:05 on 7 March gives hour 13 Mod 12
                        ' = 1.
                        Assert.Equal(String.Format(CultureInfo.InvariantCulture, "{0:MMM} {1,2} {0:yyyy} {2,2}:{0:mmtt}", at, at.Day, If(at.Hour Mod 12 = 0, 12, at.Hour Mod 12)), note("created_dt"))
                    End Sub)
    End Sub

End Class

Public Class HelpDeskCheckListTests

    <Fact>
    Public Sub RequestOfATemplateChecksAndUnchecksItsItems()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        HelpDeskRows.AddUsers("HDC_USER", "HDC_IT")
                        ' Template 1701 has two items, with seq_no 1 and 2. A template's items
                        ' start out "N".
                        HelpDeskRows.Insert("tbl_help_task_template", "temp_id,temp_name", 1701, "New PC")
                        HelpDeskRows.Insert("tbl_help_task_template_list", "temp_id,seq_no,check_item", 1701, 1, "Install the OS")
                        HelpDeskRows.Insert("tbl_help_task_template_list", "temp_id,seq_no,check_item", 1701, 2, "Join the domain")
                        Dim desk As New clsHelpDesk
                        Assert.Equal("New PC", desk.GetTemplates().Tables(0).Select("temp_id = 1701")(0)("temp_name"))
                        Dim template As DataTable = desk.GetTemplateCheckList("1701").Tables(0)
                        Assert.Equal(New Object() {"Install the OS", "Join the domain"}, template.Select("", "seq_no").Select(Function(r) r("check_item")).ToArray())
                        Assert.Equal(New Object() {"N", "N"}, template.Select().Select(Function(r) r("checked")).ToArray())

                        desk.AddInitialRequest("HDC new PC", "1", "", "", "HDC_USER", "Name of HDC_USER", "", "1")
                        Dim id As String = CStr(HelpDeskRows.Request("HDC new PC")("req_id"))
                        desk.AssignRequest(id, "HDC new PC", "1", "", "", "03/07/2014", "03/09/2014", "HDC_IT", "set it up", "HDC_IT", "1701")
                        Assert.Equal(1, desk.CheckItem(id, "2", "Y", "HDC_IT"))
                        desk.CheckItem(id, "2", "Y", "HDC_USER")
                        Dim list As DataRow() = desk.GetRequestCheckList(id).Tables(0).Select("", "seq_no")
                        Assert.Equal(New Object() {"N", "Y"}, list.Select(Function(r) r("checked")).ToArray())
                        ' An item nobody checked has checked_by "" rather than DBNull.
                        Assert.Equal(New Object() {"", "HDC_IT"}, list.Select(Function(r) r("checked_by")).ToArray())
                        Assert.Equal(1701, list(1)("temp_id"))

                        ' Unchecking passes "N" as the new state and returns the item to "N".
                        Assert.Equal(1, desk.UnCheckItem(id, "2", "N", "HDC_IT"))
                        list = desk.GetRequestCheckList(id).Tables(0).Select("", "seq_no")
                        Assert.Equal(New Object() {"N", "N"}, list.Select(Function(r) r("checked")).ToArray())
                    End Sub)
    End Sub

End Class

Public Class HelpDeskObjectTests

    <Fact>
    Public Sub AddsUpdatesSearchesObjectsAndShowsTheirRequests()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        HelpDeskRows.AddUsers("HDO_USER")
                        HelpDeskRows.Insert("tbl_mst_location", "loc_code,loc_name", "HDO1", "Head office")
                        Dim desk As New clsHelpDesk
                        Assert.Equal(1, desk.AddObject("HDO-PC1", "PO17", "250.5", "i5 8GB", "PC one", "PC", "HDO1", "2nd floor", "HDO_USER", "M-1"))
                        Assert.Equal(1, desk.AddObject("HDO-PR1", "PO17", "", "laser", "Printer one", "Printer", "", "store", "", "M-2"))
                        Dim found As DataTable = desk.SearchObjects(" and object.obj_slno like 'HDO-%'").Tables(0)
                        Dim pc As DataRow = found.Select("obj_slno = 'HDO-PC1'")(0)
                        Assert.Equal("Head office", pc("loc_name"))
                        Assert.Equal("Name of HDO_USER", pc("user_name"))
                        Assert.Equal(250.5D, CDec(pc("price")))
                        Dim printer As DataRow = found.Select("obj_slno = 'HDO-PR1'")(0)
                        Assert.Equal(0D, CDec(printer("price")))
                        Assert.True(IsDBNull(printer("user_code")))
                        Assert.Equal("", desk.GetObjectData("HDO-PR1").Tables(0).Rows(0)("loc_code"))

                        ' Without a user the update keeps the object's user
                        Assert.Equal(1, desk.UpdateObject("HDO-PC1", "PO18", "300", "i7 16GB", "PC one", "PC", "HDO1", "3rd floor", "", "M-1"))
                        Dim data As DataRow = desk.GetObjectData("HDO-PC1").Tables(0).Rows(0)
                        Assert.Equal("i7 16GB", data("specifications"))
                        Assert.Equal("3rd floor", data("place"))
                        Assert.Equal("HDO_USER", data("user_code"))

                        ' The fourth argument links each request to the object's serial, and
                        ' GetObjectHistory lists both requests.
                        desk.AddInitialRequest("HDO PC slow", "1", "", "HDO-PC1", "HDO_USER", "Name of HDO_USER", "HDO1", "1")
                        desk.AddInitialRequest("HDO PC noisy", "1", "", "HDO-PC1", "HDO_USER", "Name of HDO_USER", "HDO1", "1")
                        Dim history As DataTable = desk.GetObjectHistory("HDO-PC1").Tables(0)
                        Assert.Equal(New Object() {"HDO PC noisy", "HDO PC slow"}, history.Select("", "creator_desc").Select(Function(r) r("creator_desc")).ToArray())
                    End Sub)
    End Sub

    <Fact>
    Public Sub ObjectWithATakenSerialIsRefused()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim desk As New clsHelpDesk
                        desk.AddObject("HDO-DUP", "PO1", "10", "", "first", "PC", "", "", "", "")
                        ' A second object with the same serial raises SqlException, and the first
                        ' object's data stays unchanged.
                        Assert.Throws(Of SqlException)(Function() desk.AddObject("HDO-DUP", "PO2", "20", "", "second", "PC", "", "", "", ""))
                        Assert.Equal("first", desk.GetObjectData("HDO-DUP").Tables(0).Rows(0)("name"))
                    End Sub)
    End Sub

End Class

Public Class HelpDeskTaskTests

    <Fact>
    Public Sub WhiteBoardTasksAreAddedClosedAndShownToTheDepartmentHead()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        HelpDeskRows.AddUsers("HDT_HEAD", "HDT_EMP", "HDT_FOR")
                        HelpDeskRows.Insert("hr_department", "department_id,department_head,department_name", 1712, "HDT_HEAD", "IT support")
                        HelpDeskRows.Insert("tbl_mst_user_department", "user_code,department_id", "HDT_EMP", 1712)
                        Dim desk As New clsHelpDesk
                        ' Each AddNewTask is expected to return 1, and both tasks start in
                        ' HDT_EMP's open list.
                        Assert.Equal(1, desk.AddNewTask("HDT backup server", "", "HDT_EMP", "HDT_FOR", "IT", 1, 0, "nightly"))
                        Assert.Equal(1, desk.AddNewTask("HDT patch PCs", "", "HDT_EMP", "HDT_FOR", "IT", 2, 0, ""))
                        Dim open As DataTable = desk.GetTaskByUser("HDT_EMP").Tables(0)
                        Assert.Equal(New Object() {"HDT backup server", "HDT patch PCs"}, open.Select("", "text").Select(Function(r) r("text")).ToArray())
                        Dim id As String = CStr(open.Select("text = 'HDT backup server'")(0)("req_id"))

                        ' The percentage is sent as text and reads back as the Double 50.0.
                        Assert.Equal(1, desk.UpdateTaskPercentage("50", id))
                        Assert.Equal(1, desk.UpdateTask("HDT backup server done", id))
                        Dim task As DataRow = desk.GetTaskByID(id).Tables(0).Rows(0)
                        Assert.Equal(50.0, task("Percentage"))
                        Assert.False(IsDBNull(task("closed_dt")))
                        Assert.Equal(New Object() {"HDT patch PCs"}, desk.GetTaskByUser("HDT_EMP").Tables(0).Select().Select(Function(r) r("text")).ToArray())

                        ' Only the updated task is expected on the head's board; the still-open
                        ' "HDT patch PCs" is not there. ID on the board equals req_id.
                        Dim board As DataTable = desk.GetEmployeesTasks("HDT_HEAD").Tables(0)
                        Assert.Equal(1, board.Rows.Count)
                        Assert.Equal("HDT backup server done", board.Rows(0)("text"))
                        Assert.Equal("Name of HDT_EMP", board.Rows(0)("user_name"))
                        Assert.Equal("Name of HDT_FOR", board.Rows(0)("for"))
                        Assert.Equal(CInt(id), board.Rows(0)("ID"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub DepartmentAndTaskLookupsOfAUser()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' No user rows are inserted here, so these lookups read only department
                        ' and task rows.
                        HelpDeskRows.Insert("hr_department", "department_id,department_head,department_name", 1713, "HDD_HEAD", "Finance")
                        HelpDeskRows.Insert("tbl_mst_user_department", "user_code,department_id", "HDD_EMP", 1713)
                        HelpDeskRows.Insert("tbl_mst_user_department", "user_code,department_id", "HDD_IT", 1)
                        HelpDeskRows.Insert("tbl_help_tasks", "user_code,task_code,task_desc", "HDD_IT", 1, "Backups")
                        HelpDeskRows.Insert("tbl_help_tasks", "user_code,task_code,task_desc", "HDD_IT", 2, "Printers")
                        Dim desk As New clsHelpDesk
                        ' GetDept returns the department id as a number, while GetDeptHead takes
                        ' it as text.
                        Assert.Equal(1713, desk.GetDept("HDD_EMP"))
                        Assert.Equal("HDD_HEAD", desk.GetDeptHead("1713"))
                        ' HDD_IT differs from HDD_EMP only by department 1 and its tbl_help_tasks
                        ' rows.
                        Assert.True(desk.UserIsIT("HDD_IT"))
                        Assert.False(desk.UserIsIT("HDD_EMP"))
                        Assert.Equal(New Object() {"Backups", "Printers"}, desk.UserTasks("HDD_IT").Tables(0).Select("", "task_code").Select(Function(r) r("task_desc")).ToArray())
                    End Sub)
    End Sub

End Class
