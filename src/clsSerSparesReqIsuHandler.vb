' Reads and writes service-order spare-part requisitions (tbl_ser_spares_req_isu) and
' general-spare requests between locations (tbl_ser_general_spare_request), and updates service
' order status. Each method builds a parameter set, sends it through SqlHelper as a stored
' procedure or as parameterized SQL text, and returns a DataSet, a generated number, a Boolean or
' nothing. The listing queries filter on the status values Open, Accepted, Rejected and
' Transfered, and DeliverSerGeneralSpareTransferQSV writes Delivered. Every write method passes
' any exception to fccException.GetErrorMessage and then rethrows it, so callers still see the
' failure.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Data
Imports System.Configuration
Imports System.Data.SqlClient
''' <summary>
''' Has no fields, so calls share no in-memory state. Every method looks up its connection string
''' again through HttpContext.Current.Session, so the class only works inside an ASP.NET request
''' whose session holds a DBConnection entry.
''' </summary>
Public Class clsSerSparesReqIsuHandler
    ''' <summary>
    ''' Writes the given status text into tbl_ser_order for one order number. SQL Server converts
    ''' the string to the column's type, so a value that will not convert raises an error in the
    ''' catch block. No matching order is not an error. Callers receive Nothing, because the
    ''' function has no Return.
    ''' </summary>
    Public Function SetOrderStatus(ByVal ord_no As String, ByVal status As String)
        Dim cmd As SqlParameter() = New SqlParameter(0) {}
        Dim strSQL As String
        Try
            strSQL = "update tbl_ser_order set status=@status where ord_no=@ord_no ;"
            ' The session value is not the connection string itself. It names the AppSettings
            ' entry that holds one. If the session entry is missing, ToString throws before any
            ' SQL runs. Every method in the class resolves its connection this way.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@status", status), New SqlParameter("@ord_no", ord_no))

        Catch ErrorObj As Exception
            ' The source label is only passed to the logger. The original exception is rethrown
            ' unchanged, so callers can still catch the database error type.
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' Passes only the request's issue_code to spr_accept_ser_general_spare_request. All changes
    ''' made by the acceptance happen inside that procedure, and the method returns nothing.
    ''' </summary>
    Public Function AcceptSerGeneralSpareRequest(ByVal issue_code As String)
        ' VB array sizes give the upper index, not the length, so (0) makes one slot. In the same
        ' way, (1) makes two slots and (8) makes nine.
        Dim cmd As SqlParameter() = New SqlParameter(0) {}
        Try

            cmd(0) = New SqlParameter("@issue_code", issue_code)

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_accept_ser_general_spare_request", cmd)

        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' Has the same shape as AcceptSerGeneralSpareRequest but calls the reject procedure. The
    ''' square brackets around the name are just quoting, and SQL Server resolves them to the same
    ''' procedure name.
    ''' </summary>
    Public Function RejectSerGeneralSpareRequest(ByVal issue_code As String)
        Dim cmd As SqlParameter() = New SqlParameter(0) {}
        Try
            cmd(0) = New SqlParameter("@issue_code", issue_code)

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "[spr_reject_ser_general_spare_request]", cmd)

        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' The issue_code and transfer_code go to the transfer procedure by name. SqlClient binds
    ''' stored-procedure parameters by name, so these names must match the ones the procedure
    ''' declares, while the order in the array does not matter.
    ''' </summary>
    Public Function AcceptSerGeneralSpareTransfer(ByVal issue_code As String, ByVal transfer_code As String)
        Dim cmd As SqlParameter() = New SqlParameter(1) {}
        Try
            cmd(0) = New SqlParameter("@issue_code", issue_code)
            cmd(1) = New SqlParameter("@transfer_code", transfer_code)
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "[spr_transfer_ser_general_spare_request]", cmd)

        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function

    ''' <summary>
    ''' Sends issue_code and ord_no to the deliver procedure. The procedure alone decides how the
    ''' request and the order are updated.
    ''' </summary>
    Public Function DeliverSerGeneralSpareTransfer(ByVal issue_code As String, ByVal ord_no As String)
        Dim cmd As SqlParameter() = New SqlParameter(1) {}
        Try
            cmd(0) = New SqlParameter("@issue_code", issue_code)
            cmd(1) = New SqlParameter("@ord_no", ord_no)
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "[spr_deliver_ser_general_spare_request]", cmd)

        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' Does the delivery with two inline statements and no procedure. The request row gets
    ''' asked_status 'Delivered', and the order gets the numeric status 4.
    ''' </summary>
    Public Function DeliverSerGeneralSpareTransferQSV(ByVal issue_code As String, ByVal ord_no As String)
        Dim cmd As SqlParameter() = New SqlParameter(1) {}
        Try
            cmd(0) = New SqlParameter("@issue_code", issue_code)
            cmd(1) = New SqlParameter("@ord_no", ord_no)
            Dim sql As String = ""
            Dim sql2 As String = ""
            sql = " update [dbo].[tbl_ser_general_spare_request] set [asked_status]='Delivered' where [issue_code]=@issue_code ; "
            sql2 = " update [dbo].[tbl_ser_order] set status=4 where ord_no=@ord_no ;"
            ' Each statement gets only the parameter it names. @issue_code goes to the request
            ' update, and @ord_no goes to the order update below.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sql, cmd(0))
            ' The two updates are separate calls. If this second one throws, the request row stays
            ' marked Delivered while the order status is unchanged.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sql2, cmd(1))

        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' Sends nine request values, indices 0 to 8, to the insert procedure. The quantity arrives as
    ''' a string, so if the procedure declares it numeric, SQL Server does the conversion, and a
    ''' non-numeric quantity fails there and reaches the catch block.
    ''' </summary>
    Public Function InsertSerGeneralSpareRequest(ByVal user_code As String, ByVal asked_to_loc_code As String, ByVal asked_from_loc_code As String, ByVal asked_stk_code As String, ByVal asked_qty As String, ByVal asked_ord_no As String, ByVal asked_status As String, ByVal asked_date As DateTime, ByVal update_date As DateTime)
        Dim cmd As SqlParameter() = New SqlParameter(8) {}
        Try
            cmd(0) = New SqlParameter("@user_code", user_code)
            cmd(1) = New SqlParameter("@asked_to_loc_code", asked_to_loc_code)
            cmd(2) = New SqlParameter("@asked_from_loc_code", asked_from_loc_code)
            cmd(3) = New SqlParameter("@asked_stk_code", asked_stk_code)
            cmd(4) = New SqlParameter("@asked_qty", asked_qty)
            cmd(5) = New SqlParameter("@asked_ord_no", asked_ord_no)
            cmd(6) = New SqlParameter("@asked_status", asked_status)
            cmd(7) = New SqlParameter("@asked_date", asked_date)
            cmd(8) = New SqlParameter("@update_date", update_date)
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_insert_ser_general_spare_request", cmd)

        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' Lists the locations that can supply a given stock item, as name and code pairs for a
    ''' selection list.
    ''' </summary>
    Public Function listSpareLocation(ByVal stk_code As String) As DataSet
        Dim dsSOD As DataSet
        Dim strSQL As String
        ' A location qualifies when its stock-on-hand row for the item has qty above 0, and it is
        ' either of type 'W' or is the location whose code is stored as the description of the
        ' 'general spare' row in tbl_mst_ranges. For example, qty 5 at a non-W location appears
        ' only if that location is the general-spare one, and qty 0 never appears. The subquery
        ' must give at most one row, or SQL Server raises an error.
        strSQL = "select l.loc_name,l.loc_code from tbl_mst_location l inner join tbl_gen_stock_on_hand s on s.loc_code=l.loc_code where stk_code=@stk_code and qty>0 and (l.loc_type='W' or s.loc_code=(select [description] from tbl_mst_ranges where [type_code]='general spare'))"
        dsSOD = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@stk_code", stk_code))
        Return dsSOD
    End Function
    ''' <summary>
    ''' Returns every general-spare request, whatever its status, with user and location names
    ''' resolved.
    ''' </summary>
    Public Function listSpareRequests() As DataSet
        Dim dsSOD As DataSet
        Dim strSQL As String
        strSQL = "SELECT [user_name],l1.loc_name [To Location],l2.loc_name [From Location],[asked_stk_code],[asked_qty],[asked_ord_no] "
        strSQL += " ,[asked_status],[asked_date] FROM [tbl_ser_general_spare_request] s left join tbl_mst_user u on s.user_code=u.user_code "
        ' The left join keeps a request even when its user_code matches no user, in which case
        ' user_name is NULL. The inner joins drop a request whose to or from code matches no
        ' location. The leading vbTab only separates tokens. Sorting is alphabetical on the status
        ' text, so Accepted, Delivered, Open, Rejected and Transfered come in that order.
        strSQL += vbTab & "inner join tbl_mst_location l1 on s.[asked_to_loc_code]=l1.loc_code inner join tbl_mst_location l2 on s.[asked_from_loc_code]=l2.loc_code order by [asked_status] "

        dsSOD = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
        Return dsSOD
    End Function
    ''' <summary>
    ''' Uses the same query as listSpareRequests, limited to requests raised for one service order
    ''' through asked_ord_no.
    ''' </summary>
    Public Function listSpareRequest(ByVal ord_no As String) As DataSet
        Dim dsSOD As DataSet
        Dim strSQL As String
        strSQL = "SELECT [user_name],l1.loc_name [To Location],l2.loc_name [From Location],[asked_stk_code],[asked_qty],[asked_ord_no] "
        strSQL += " ,[asked_status],[asked_date] FROM [tbl_ser_general_spare_request] s left join tbl_mst_user u on s.user_code=u.user_code "
        strSQL += vbTab & "inner join tbl_mst_location l1 on s.[asked_to_loc_code]=l1.loc_code inner join tbl_mst_location l2 on s.[asked_from_loc_code]=l2.loc_code where asked_ord_no=@ord_no order by [asked_status] "

        dsSOD = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@ord_no", ord_no))
        Return dsSOD
    End Function
    ''' <summary>
    ''' Shows Open requests whose source location is loc_code, that is, the requests that location
    ''' is being asked to fill. The query also returns issue_code, which the accept, reject and
    ''' transfer methods take as their key.
    ''' </summary>
    Public Function listSpareRequestsForLocation(ByVal loc_code As String) As DataSet
        Dim dsSOD As DataSet
        Dim strSQL As String
        strSQL = "SELECT [issue_code],[user_name],l1.loc_name [To Location],l2.loc_name [From Location],[asked_stk_code],[asked_qty],[asked_ord_no] "
        strSQL += " ,[asked_status],[asked_date] FROM [tbl_ser_general_spare_request] s left join tbl_mst_user u on s.user_code=u.user_code "
        strSQL += vbTab & "inner join tbl_mst_location l1 on s.[asked_to_loc_code]=l1.loc_code inner join tbl_mst_location l2 on s.[asked_from_loc_code]=l2.loc_code where l2.loc_code=@loc_code and [asked_status]='Open' order by [asked_status] "

        dsSOD = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@loc_code", loc_code))
        Return dsSOD
    End Function
    ''' <summary>
    ''' Shows requests in 'Transfered' status whose destination is loc_code. The issue_code it
    ''' returns is what the deliver methods take.
    ''' </summary>
    Public Function listSpareRequestsToLocation(ByVal loc_code As String) As DataSet
        Dim dsSOD As DataSet
        Dim strSQL As String
        strSQL = "SELECT [issue_code],[user_name],l1.loc_name [To Location],l2.loc_name [From Location],[asked_stk_code],[asked_qty],[asked_ord_no] "
        strSQL += " ,[asked_status],[asked_date] FROM [tbl_ser_general_spare_request] s left join tbl_mst_user u on s.user_code=u.user_code "
        strSQL += vbTab & "inner join tbl_mst_location l1 on s.[asked_to_loc_code]=l1.loc_code inner join tbl_mst_location l2 on s.[asked_from_loc_code]=l2.loc_code where l1.loc_code=@loc_code and [asked_status]='Transfered' order by [asked_status] "

        dsSOD = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@loc_code", loc_code))
        Return dsSOD
    End Function
    ''' <summary>
    ''' Spans all locations and returns requests in the Open, Accepted or Rejected states.
    ''' Transfered and Delivered requests are left out.
    ''' </summary>
    Public Function listSpareRequestsFromGeneral() As DataSet
        Dim dsSOD As DataSet
        Dim strSQL As String
        strSQL = "SELECT [issue_code],[user_name],l1.loc_name [To Location],l2.loc_name [From Location],[asked_stk_code],[asked_qty],[asked_ord_no] "
        strSQL += " ,[asked_status],[asked_date] FROM [tbl_ser_general_spare_request] s left join tbl_mst_user u on s.user_code=u.user_code "
        strSQL += vbTab & "inner join tbl_mst_location l1 on s.[asked_to_loc_code]=l1.loc_code inner join tbl_mst_location l2 on s.[asked_from_loc_code]=l2.loc_code where [asked_status]='Open' or [asked_status]='Accepted' or [asked_status]='Rejected' order by [asked_status] "

        dsSOD = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
        Return dsSOD
    End Function

    ''' <summary>
    ''' Returns the most recent requisition batch for an order, with location name and code, unless
    ''' the order already appears in any general-spare request.
    ''' </summary>
    Public Function listData23(ByVal sOrdNo As String) As DataSet
        Dim dsSOD As DataSet
        Dim strSQL As String
        strSQL = " SELECT ISU.line_no, ISU.req_no, ISU.ord_no, ISU.stk_code, STK.stk_desc, ISU.req_qty, ISU.req_by, ISU.req_dt, ISU.issued_qty,l.loc_name,ISU.loc_code, "
        strSQL += " ISU.issued_by, ISU.issued_dt, ISU.tech_rmk, ISU.str_rmk,SO.qty_estimate, SO.qty_received, SO.model_code, USR.user_name, SER.billing_type  "
        strSQL += " FROM tbl_ser_spares_req_isu ISU inner join tbl_mst_stock STK on STK.stk_code=ISU.stk_code left join tbl_ser_ord_estimate_det SO on SO.ord_no=ISU.ord_no and SO.line_no=ISU.line_no inner join tbl_ser_order SER on SER.ord_no=ISU.ord_no inner join tbl_mst_user USR on USR.user_code=ISU.req_by inner join tbl_mst_location l on isu.loc_code=l.loc_code "
        ' The MAX(req_Dt) subquery keeps only the rows stamped with the order's latest request
        ' time. For example, if lines were requested at 10:00 and 10:05, only the 10:05 lines come
        ' back. The "is not null" filter matters because NOT IN against a list holding a NULL
        ' matches nothing, which would hide every order. The left join to the estimate details
        ' keeps lines that have no estimate row, with NULL estimate columns.
        strSQL += " WHERE ISU.ord_no=@ord_no and ISU.ord_no not in (select [asked_ord_no] from [tbl_ser_general_spare_request] where [asked_ord_no] is not null) and ISU.req_dt=(SELECT CONVERT(datetime,MAX(req_Dt))FROM tbl_ser_spares_req_isu WHERE ord_no=@ord_no) "
        dsSOD = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@ord_no", sOrdNo))
        Return dsSOD
    End Function
    ''' <summary>
    ''' Creates one requisition line through the insert procedure and returns the request number
    ''' that the procedure generates.
    ''' </summary>
    Public Function InsertData(ByVal objDClass As clsSerSparesReqIsu)
        Dim cmd As SqlParameter() = New SqlParameter(7) {}
        Try
            cmd(0) = New SqlParameter("@line_no", objDClass.line_no)
            cmd(1) = New SqlParameter("@ord_no", objDClass.ord_no)
            cmd(2) = New SqlParameter("@stk_code", objDClass.stk_code)
            cmd(3) = New SqlParameter("@req_qty", objDClass.req_qty)
            cmd(4) = New SqlParameter("@req_by", objDClass.req_by)
            cmd(5) = New SqlParameter("@tech_rmk", objDClass.tech_rmk)
            cmd(6) = New SqlParameter("@loc_code", objDClass.loc_code)
            ' This is an output parameter declared VarChar(10), and the procedure fills it in. It
            ' carries no input value.
            cmd(7) = New SqlParameter("@req_no", SqlDbType.VarChar, 10)
            cmd(7).Direction = ParameterDirection.Output
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Insert_tbl_ser_spares_req_isu", cmd)
            ' Output values are readable only after the command finishes. If the procedure leaves
            ' the value unset, it comes back as DBNull, whose ToString is an empty string.
            Return cmd(7).Value.ToString

        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' Sends the same eight parameters as InsertData to the Rec insert procedure and also returns
    ''' the generated request number as a string.
    ''' </summary>
    Public Function RecInsertData(ByVal objDClass As clsSerSparesReqIsu)
        Dim cmd As SqlParameter() = New SqlParameter(7) {}
        Try
            cmd(0) = New SqlParameter("@line_no", objDClass.line_no)
            cmd(1) = New SqlParameter("@ord_no", objDClass.ord_no)
            cmd(2) = New SqlParameter("@stk_code", objDClass.stk_code)
            cmd(3) = New SqlParameter("@req_qty", objDClass.req_qty)
            cmd(4) = New SqlParameter("@req_by", objDClass.req_by)
            cmd(5) = New SqlParameter("@tech_rmk", objDClass.tech_rmk)
            cmd(6) = New SqlParameter("@loc_code", objDClass.loc_code)
            cmd(7) = New SqlParameter("@req_no", SqlDbType.VarChar, 10)
            cmd(7).Direction = ParameterDirection.Output
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Rec_Insert_tbl_ser_spares_req_isu", cmd)
            Return cmd(7).Value.ToString

        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    Public Function ValidateStock(ByVal sStkCode As String, ByVal sIssuedQty As String, ByVal sLocCode As String) As String
        ' Makes five slots, indices 0 to 4: three inputs and two outputs.
        Dim cmd As SqlParameter() = New SqlParameter(4) {}
        Try
            cmd(0) = New SqlParameter("@stk_code", sStkCode)
            cmd(1) = New SqlParameter("@issued_qty", sIssuedQty)
            cmd(2) = New SqlParameter("@loc_code", sLocCode)
            cmd(3) = New SqlParameter("@Result", SqlDbType.VarChar, 5000)
            cmd(3).Direction = ParameterDirection.Output
            cmd(4) = New SqlParameter("@Error", SqlDbType.VarChar, 1)
            cmd(4).Direction = ParameterDirection.Output
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_SpareIssue_Stock", cmd)
            ' The two outputs are read only after execution. Both become strings through ToString,
            ' so a DBNull output arrives here as an empty string.
            Dim sResult As String = cmd(3).Value.ToString
            Dim sError As String = cmd(4).Value.ToString
            ' Since sError is already a string, the test comes down to whether it is empty. An
            ' @Error of one character such as "Y" makes the method return the @Result text.
            If IsDBNull(sError) Or sError = "" Then
                Return ""
            Else
                Return sResult
            End If
        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "ValidateData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' Records an issue against one requisition line, identified by line_no, req_no and ord_no,
    ''' through the update procedure. The status pair and department are passed through unchanged,
    ''' and their meaning is defined in the procedure.
    ''' </summary>
    Public Function UpdateData(ByVal objDClass As clsSerSparesReqIsu, ByVal iStatus As Integer, ByVal iStatus_New As Integer, ByVal sDept As String) As Boolean
        Dim cmd As SqlParameter() = New SqlParameter(10) {}
        Try
            cmd(0) = New SqlParameter("@line_no", objDClass.line_no)
            cmd(1) = New SqlParameter("@req_no", objDClass.req_no)
            cmd(2) = New SqlParameter("@ord_no", objDClass.ord_no)
            cmd(3) = New SqlParameter("@stk_code", objDClass.stk_code)
            cmd(4) = New SqlParameter("@issued_qty", objDClass.issued_qty)
            cmd(5) = New SqlParameter("@issued_by", objDClass.issued_by)
            cmd(6) = New SqlParameter("@str_rmk", objDClass.str_rmk)
            cmd(7) = New SqlParameter("@Status", iStatus)
            cmd(8) = New SqlParameter("@Status_New", iStatus_New)
            cmd(9) = New SqlParameter("@Department", sDept)
            cmd(10) = New SqlParameter("@loc_code", objDClass.loc_code)
            Dim intRec As Integer
            intRec = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Update_tbl_ser_spares_req_isu", cmd)
            ' ExecuteNonQuery returns the affected row count, so 0 means no line matched and gives
            ' False. A procedure that sets NOCOUNT ON reports -1, and that also counts as True
            ' here.
            If intRec = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' Sends the same eleven parameters as UpdateData to the _2 procedure, with the same rule that
    ''' a row count of 0 gives False and anything else gives True.
    ''' </summary>
    Public Function UpdateData2(ByVal objDClass As clsSerSparesReqIsu, ByVal iStatus As Integer, ByVal iStatus_New As Integer, ByVal sDept As String) As Boolean
        Dim cmd As SqlParameter() = New SqlParameter(10) {}
        Try
            cmd(0) = New SqlParameter("@line_no", objDClass.line_no)
            cmd(1) = New SqlParameter("@req_no", objDClass.req_no)
            cmd(2) = New SqlParameter("@ord_no", objDClass.ord_no)
            cmd(3) = New SqlParameter("@stk_code", objDClass.stk_code)
            cmd(4) = New SqlParameter("@issued_qty", objDClass.issued_qty)
            cmd(5) = New SqlParameter("@issued_by", objDClass.issued_by)
            cmd(6) = New SqlParameter("@str_rmk", objDClass.str_rmk)
            cmd(7) = New SqlParameter("@Status", iStatus)
            cmd(8) = New SqlParameter("@Status_New", iStatus_New)
            cmd(9) = New SqlParameter("@Department", sDept)
            cmd(10) = New SqlParameter("@loc_code", objDClass.loc_code)
            Dim intRec As Integer
            intRec = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Update_tbl_ser_spares_req_isu_2", cmd)
            If intRec = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' Replaces the technician remark on one line, found by the same three-part key as UpdateData.
    ''' It returns False when no row was affected.
    ''' </summary>
    Public Function UpdateRemarks(ByVal objDClass As clsSerSparesReqIsu) As Boolean
        Dim cmd As SqlParameter() = New SqlParameter(3) {}
        Try
            cmd(0) = New SqlParameter("@line_no", objDClass.line_no)
            cmd(1) = New SqlParameter("@req_no", objDClass.req_no)
            cmd(2) = New SqlParameter("@ord_no", objDClass.ord_no)
            cmd(3) = New SqlParameter("@tech_rmk", objDClass.tech_rmk)
            Dim intRec As Integer
            intRec = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Update_req_isu_rmk", cmd)
            If intRec = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ErrorObj As Exception
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' Uses the line_no, req_no and ord_no already set on the passed object as the key, then
    ''' overwrites the object's fields with the stored row. Because the parameter is ByRef, the
    ''' caller's variable holds the filled object afterwards.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsSerSparesReqIsu) As Boolean
        Dim intline_no As Integer
        Dim strreq_no As String
        Dim strord_no As String
        Dim drSOD As SqlDataReader = Nothing
        Dim strWhere As String
        intline_no = objClassData.line_no
        strreq_no = objClassData.req_no
        strord_no = objClassData.ord_no
        ' The three columns together identify a single line, so at most one row is expected. Only
        ' the first row read is used.
        strWhere = "SELECT * FROM tbl_ser_spares_req_isu WHERE line_no = @line_no AND req_no = @req_no AND ord_no = @ord_no"
        Dim cmd As SqlParameter() = New SqlParameter(0) {}
        Try
            cmd(0) = New SqlParameter("@strSQL", strWhere)
            drSOD = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strWhere, New SqlParameter("@line_no", intline_no), New SqlParameter("@req_no", strreq_no), New SqlParameter("@ord_no", strord_no))
            ' When no row matches, the object keeps its key values and its other fields unchanged,
            ' yet the method still returns True. True therefore does not mean that a row was
            ' found.
            If drSOD.Read Then
                ' CStr and CDate throw on DBNull, so a NULL in any of these columns makes the
                ' method fail through the catch block.
                objClassData.line_no = CStr(drSOD("line_no"))
                objClassData.req_no = CStr(drSOD("req_no"))
                objClassData.ord_no = CStr(drSOD("ord_no"))
                objClassData.stk_code = CStr(drSOD("stk_code"))
                objClassData.req_qty = CStr(drSOD("req_qty"))
                objClassData.req_by = CStr(drSOD("req_by"))
                objClassData.req_dt = CDate(drSOD("req_dt"))
                objClassData.issued_qty = CStr(drSOD("issued_qty"))
                objClassData.issued_by = CStr(drSOD("issued_by"))
                objClassData.issued_dt = CDate(drSOD("issued_dt"))
                objClassData.tech_rmk = CStr(drSOD("tech_rmk"))
                objClassData.str_rmk = CStr(drSOD("str_rmk"))
                objClassData.loc_code = CStr(drSOD("loc_code"))
            End If
            ' The reader is closed here on success and in the catch block on failure, so the
            ' connection is released on both paths.
            drSOD.Close()
            Return True

        Catch ErrorObj As Exception
            ' drSOD is still Nothing if ExecuteReader itself threw, so the check avoids a second
            ' exception in the handler.
            If Not drSOD Is Nothing AndAlso Not drSOD.IsClosed Then drSOD.Close()
            Dim FCCError As New fccException
            Dim Src As String
            Src = "InsertData"
            FCCError.GetErrorMessage(ErrorObj, Src)
            Throw ErrorObj
        End Try
    End Function
    ''' <summary>
    ''' Returns the order's latest requisition batch in the same way as listData23. Because of the
    ''' comma-style inner joins, a line appears only if a matching estimate detail, order, stock
    ''' item and requesting user all exist.
    ''' </summary>
    Public Function listData(ByVal sOrdNo As String) As DataSet
        Dim dsSOD As DataSet
        Dim strSQL As String
        strSQL = " SELECT ISU.line_no, ISU.req_no, ISU.ord_no, ISU.stk_code, STK.stk_desc, ISU.req_qty, ISU.req_by, ISU.req_dt, ISU.issued_qty, "
        strSQL = strSQL + " ISU.issued_by, ISU.issued_dt, ISU.tech_rmk, ISU.str_rmk,SO.qty_estimate, SO.qty_received, SO.model_code, USR.user_name, SER.billing_type "
        strSQL = strSQL + " FROM tbl_ser_spares_req_isu ISU,tbl_mst_stock STK, tbl_ser_ord_estimate_det SO, tbl_ser_order SER, tbl_mst_user USR "
        strSQL = strSQL + " WHERE STK.stk_code=ISU.stk_code AND SO.ord_no=ISU.ord_no AND SO.line_no=ISU.line_no AND "
        strSQL = strSQL + " USR.user_code=ISU.req_by AND SER.ord_no=ISU.ord_no AND ISU.req_dt=(SELECT CONVERT(datetime,MAX(req_Dt))FROM tbl_ser_spares_req_isu WHERE ord_no=@ord_no)"
        strSQL = strSQL + " AND ISU.ord_no=@ord_no "

        dsSOD = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@ord_no", sOrdNo))
        Return dsSOD
    End Function
    ''' <summary>
    ''' Returns every requisition line for the order across all batches, sorted by req_no. strSQL
    ''' starts as Nothing, and VB's += treats that as an empty string.
    ''' </summary>
    Public Function listData2(ByVal sOrdNo As String) As DataSet
        Dim dsSOD As DataSet
        Dim strSQL As String

        strSQL += "SELECT ISU.line_no, ISU.req_no, ISU.ord_no, ISU.stk_code, STK.stk_desc, "
        strSQL += "ISU.req_qty, ISU.req_by, ISU.req_dt, ISU.issued_qty,ISU.issued_by, "
        strSQL += "ISU.issued_dt, ISU.tech_rmk, ISU.str_rmk,SO.qty_estimate, "
        strSQL += "SO.qty_received, SO.model_code, USR.user_name, SER.billing_type "
        strSQL += "FROM tbl_ser_spares_req_isu ISU,tbl_mst_stock STK, "
        strSQL += "tbl_ser_ord_estimate_det SO, tbl_ser_order SER, tbl_mst_user USR "
        strSQL += "WHERE STK.stk_code=ISU.stk_code AND SO.ord_no=ISU.ord_no AND "
        strSQL += "SO.line_no=ISU.line_no AND USR.user_code=ISU.req_by AND "
        strSQL += "SER.ord_no=ISU.ord_no AND ISU.ord_no=@ord_no "
        strSQL += "order by req_no"
        dsSOD = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@ord_no", sOrdNo))
        Return dsSOD
    End Function
    ''' <summary>
    ''' Removes every requisition line of the order in one statement. An order with no lines deletes
    ''' nothing without error. The returned DataSet is never assigned, so callers receive Nothing.
    ''' </summary>
    Public Function DeleteData(ByVal sOrdNo As String) As DataSet
        Dim dsSOD As DataSet
        Dim strSQL As String
        strSQL += " delete from tbl_ser_spares_req_isu "
        strSQL = strSQL + " where ord_no =@ord_no "
        SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@ord_no", sOrdNo))
        Return dsSOD
    End Function
    ''' <summary>
    ''' Joins tbl_mst_user twice, once as requester (TECH) and once as issuer (ISS). Because both
    ''' joins are inner, a line whose issued_by matches no user is left out. The newest requests
    ''' come first.
    ''' </summary>
    Public Function listRequisitionHistory(ByVal sOrdNo As String) As DataSet
        Dim dsSOD As DataSet
        Dim strSQL As String
        strSQL = " SELECT SRI.stk_code, STK.stk_desc, TECH.user_name AS req_name, SRI.req_qty, SRI.req_dt, "
        strSQL = strSQL + " ISS.user_name AS issued_name, SRI.issued_qty, SRI.issued_dt, SRI.tech_rmk, SRI.str_rmk "
        strSQL = strSQL + " FROM tbl_ser_spares_req_isu SRI, tbl_mst_stock STK, tbl_mst_user TECH, tbl_mst_user ISS "
        strSQL = strSQL + " WHERE STK.stk_code=SRI.stk_code AND TECH.user_code=SRI.req_by AND ISS.user_code=SRI.issued_by AND SRI.ord_no = @ord_no ORDER BY SRI.req_dt DESC"

        dsSOD = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@ord_no", sOrdNo))
        Return dsSOD
    End Function
End Class
