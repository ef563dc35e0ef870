' Reads and writes service invoice data in SQL Server. Each method gets its connection string from
' application settings, using the key held in the current web session under "DBConnection", and
' then runs a parameterised query or stored procedure through SqlHelper. The lookup methods read
' the service order, its estimate header and billable lines, the customer and a loaner phone's
' stock price. Two insert methods pass a filled header object to one of two stored procedures and
' return its output message. LoadPrintHeader and listPrintDetails read a stored invoice header and
' its lines back by invoice number; every method needs an active HttpContext with a session.
#Region " Imports "
Imports RenleTec.clsGlobals
Imports RenleTec.clsServiceInvoiceHandler
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web
Imports System.Collections.Generic

Imports System
#End Region

''' <summary>
''' Declares no fields, so an instance carries no state between calls and its methods can be called
''' in any order.
''' </summary>
Public Class clsServiceInvoiceHandler

    ''' <summary>
    ''' Counts service orders with the given order number whose status is in the set built from
    ''' iStatus. A result above zero means the order is in one of those states.
    ''' </summary>
    Public Function CheckForUpdate(ByVal sOrdNo As String, ByVal iStatus As Object) As Integer

        Dim strQry As String
        Dim lstParams As New List(Of SqlParameter)
        Dim lstNames As New List(Of String)
        Dim lstValues As New List(Of Object)

        ' A Nothing order number is sent as an empty string, so the query still runs and the count
        ' comes back as zero unless an order is stored with an empty number.
        lstParams.Add(New SqlParameter("@ord_no", If(sOrdNo, String.Empty)))

        ' A string status is read as a comma-separated list. For example, "'O', 'C'" splits into
        ' "'O'" and " 'C'", and after trimming and unquoting these become O and C.
        If TypeOf iStatus Is String Then
            For Each sPart As String In CStr(iStatus).Split(","c)
                lstValues.Add(UnquoteStatus(sPart.Trim()))
            Next
        Else
            ' Any other value, such as a number, is bound as a single status. Nothing is bound as
            ' DBNull.
            lstValues.Add(If(iStatus, DBNull.Value))
        End If

        ' Each value gets its own numbered parameter, so status text never enters the SQL itself.
        ' Two values give @status0 and @status1.
        For i As Integer = 0 To lstValues.Count - 1
            lstNames.Add("@status" & i.ToString())
            lstParams.Add(New SqlParameter("@status" & i.ToString(), lstValues(i)))
        Next

        ' Only the generated parameter names are joined into the SQL, so two values give status
        ' IN(@status0,@status1). An empty status string still yields one parameter holding an
        ' empty string, because Split returns a single element.
        strQry = " SELECT COUNT(*) FROM tbl_ser_order WHERE ord_no=@ord_no AND status IN(" & String.Join(",", lstNames.ToArray()) & ")"


        ' COUNT(*) always returns exactly one row, so the scalar holds a number that CInt converts
        ' directly.
        Return CInt(SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQry, lstParams.ToArray()))
    End Function

    ''' <summary>
    ''' Removes one enclosing pair of single quotes and turns each doubled quote back into one, so
    ''' 'it''s' becomes it's. A value shorter than two characters, or not wrapped in quotes on both
    ''' sides, is returned unchanged; a lone ' therefore stays as it is.
    ''' </summary>
    Private Shared Function UnquoteStatus(ByVal sValue As String) As String
        If sValue.Length >= 2 AndAlso sValue.StartsWith("'") AndAlso sValue.EndsWith("'") Then
            Return sValue.Substring(1, sValue.Length - 2).Replace("''", "'")
        End If
        Return sValue
    End Function

    Public Function InsertServiceInvoice(ByVal objHdrClass As clsSerInvoiceHdr) As String


        ' The array has thirty slots, indexes 0 to 29. Each parameter name must match a parameter
        ' of the stored procedure, and slot 29 is kept for the output.
        Dim parm(29) As SqlParameter
        Dim strID As String
        Try

            parm(0) = New SqlParameter("@trn_dt", objHdrClass.trn_dt)
            parm(1) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            parm(2) = New SqlParameter("@custm_code", objHdrClass.custm_code)
            parm(3) = New SqlParameter("@custm_name", objHdrClass.custm_name)
            parm(4) = New SqlParameter("@phone1", objHdrClass.phone1)
            parm(5) = New SqlParameter("@mobile_slno", objHdrClass.mobile_slno)
            parm(6) = New SqlParameter("@model_code", objHdrClass.model_code)
            parm(7) = New SqlParameter("@maintenance_disc", objHdrClass.maintenance_disc)
            parm(8) = New SqlParameter("@wksp_charge", objHdrClass.wksp_charge)
            parm(9) = New SqlParameter("@labour_charge", objHdrClass.labour_charge)
            parm(10) = New SqlParameter("@loaner_phone_cost", objHdrClass.loaner_phone_cost)
            parm(11) = New SqlParameter("@spare_charge_total", objHdrClass.spare_charge_total)
            parm(12) = New SqlParameter("@shw_disc", objHdrClass.shw_disc)
            parm(13) = New SqlParameter("@grand_total", objHdrClass.grand_total)
            parm(14) = New SqlParameter("@redeem_amt", objHdrClass.redeem_amt)
            parm(15) = New SqlParameter("@pmt_amt", objHdrClass.pmt_amt)
            parm(16) = New SqlParameter("@cash", objHdrClass.cash)
            parm(17) = New SqlParameter("@earned_lty_pts", objHdrClass.earned_lty_pts)
            parm(18) = New SqlParameter("@total_lty_pts", objHdrClass.total_lty_pts)
            parm(19) = New SqlParameter("@redeem_pts", objHdrClass.redeem_pts)
            parm(20) = New SqlParameter("@avail_kd", objHdrClass.avail_kd)
            parm(21) = New SqlParameter("@loaner_phone_returned", objHdrClass.loaner_phone_returned)
            parm(22) = New SqlParameter("@pmt_mode", objHdrClass.pmt_mode)
            parm(23) = New SqlParameter("@src_code", objHdrClass.src_code)
            parm(24) = New SqlParameter("@src_gp_code", objHdrClass.src_gp_code)
            parm(25) = New SqlParameter("@others", objHdrClass.others)
            parm(26) = New SqlParameter("@remarks", objHdrClass.remarks)
            parm(27) = New SqlParameter("@loc_code", objHdrClass.loc_code)
            parm(28) = New SqlParameter("@user_code", objHdrClass.user_code)
            ' The output is declared as VarChar of size 10, so the message is read back at that
            ' declared size.
            parm(29) = New SqlParameter("@message", SqlDbType.VarChar, 10)
            parm(29).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_service_invoice", parm)

            ' The output value can be read only after the call returns. If the procedure leaves it
            ' unset, the value is DBNull, and its ToString gives an empty string.
            strID = parm(29).Value.ToString
            Return strID

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the same thirty parameters as InsertServiceInvoice but calls
    ''' spr_rec_Insert_service_invoice. A change to the parameter list must be made in both methods
    ''' so that each stays in step with its procedure.
    ''' </summary>
    Public Function RecordInsertServiceInvoice(ByVal objHdrClass As clsSerInvoiceHdr) As String


        Dim parm(29) As SqlParameter
        Dim strID As String
        Try

            parm(0) = New SqlParameter("@trn_dt", objHdrClass.trn_dt)
            parm(1) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            parm(2) = New SqlParameter("@custm_code", objHdrClass.custm_code)
            parm(3) = New SqlParameter("@custm_name", objHdrClass.custm_name)
            parm(4) = New SqlParameter("@phone1", objHdrClass.phone1)
            parm(5) = New SqlParameter("@mobile_slno", objHdrClass.mobile_slno)
            parm(6) = New SqlParameter("@model_code", objHdrClass.model_code)
            parm(7) = New SqlParameter("@maintenance_disc", objHdrClass.maintenance_disc)
            parm(8) = New SqlParameter("@wksp_charge", objHdrClass.wksp_charge)
            parm(9) = New SqlParameter("@labour_charge", objHdrClass.labour_charge)
            parm(10) = New SqlParameter("@loaner_phone_cost", objHdrClass.loaner_phone_cost)
            parm(11) = New SqlParameter("@spare_charge_total", objHdrClass.spare_charge_total)
            parm(12) = New SqlParameter("@shw_disc", objHdrClass.shw_disc)
            parm(13) = New SqlParameter("@grand_total", objHdrClass.grand_total)
            parm(14) = New SqlParameter("@redeem_amt", objHdrClass.redeem_amt)
            parm(15) = New SqlParameter("@pmt_amt", objHdrClass.pmt_amt)
            parm(16) = New SqlParameter("@cash", objHdrClass.cash)
            parm(17) = New SqlParameter("@earned_lty_pts", objHdrClass.earned_lty_pts)
            parm(18) = New SqlParameter("@total_lty_pts", objHdrClass.total_lty_pts)
            parm(19) = New SqlParameter("@redeem_pts", objHdrClass.redeem_pts)
            parm(20) = New SqlParameter("@avail_kd", objHdrClass.avail_kd)
            parm(21) = New SqlParameter("@loaner_phone_returned", objHdrClass.loaner_phone_returned)
            parm(22) = New SqlParameter("@pmt_mode", objHdrClass.pmt_mode)
            parm(23) = New SqlParameter("@src_code", objHdrClass.src_code)
            parm(24) = New SqlParameter("@src_gp_code", objHdrClass.src_gp_code)
            parm(25) = New SqlParameter("@others", objHdrClass.others)
            parm(26) = New SqlParameter("@remarks", objHdrClass.remarks)
            parm(27) = New SqlParameter("@loc_code", objHdrClass.loc_code)
            parm(28) = New SqlParameter("@user_code", objHdrClass.user_code)
            parm(29) = New SqlParameter("@message", SqlDbType.VarChar, 10)
            parm(29).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_rec_Insert_service_invoice", parm)

            strID = parm(29).Value.ToString
            Return strID

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    'check whether reference order already exist or not
    Public Function GetActiveServiceOrder(ByVal strSerOrder As String) As SqlDataReader
        Try
            Dim strSql As String

            ' Reads ord_no_new for the given order number. The reader has no rows when that order
            ' is not in tbl_ser_order.
            strSql = "select ord_no_new from tbl_ser_order where ord_no=@ord_no"
            ' The reader is returned open, so the caller owns it and must close it after reading.
            Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@ord_no", If(strSerOrder, String.Empty)))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader that has a row only when the order number exists in tbl_ser_order. Callers
    ''' test it with Read or HasRows and then close it.
    ''' </summary>
    Public Function ValidateOrder(ByVal sOrdNo As String) As SqlDataReader
        Try
            Dim strSql As String

            strSql = " SELECT ord_no FROM tbl_ser_order WHERE ord_no=@ord_no"

            Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@ord_no", If(sOrdNo, String.Empty)))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists the billable spare parts on an order's estimate, together with their stock
    ''' descriptions.
    ''' </summary>
    Public Function GetEstimateDetRecords(ByVal sSONum As String) As DataSet
        Try
            Dim strSql As String

            ' spares_price is worked out per row as quantity received times unit charge. For
            ' example, 2 received at 15.5 gives 31.
            strSql = "SELECT  SO.part_code,STK.stk_desc, SO.spares_charge,SO.qty_received,SO.qty_received * SO.spares_charge as spares_price,chargeable "

            strSql = strSql & " FROM tbl_ser_ord_estimate_det SO, tbl_mst_stock STK "
            ' The comma join acts as an inner join, so a part whose code is missing from
            ' tbl_mst_stock is left out. Only rows with both active and show_in_bill set to 'Y'
            ' appear.
            strSql = strSql & " WHERE SO.active='Y' AND STK.stk_code=SO.part_code AND SO.show_in_bill='Y' AND SO.ord_no=@ord_no"

            ' The DataSet is fully filled before it is returned, so unlike the reader methods
            ' nothing is left open for the caller to close.
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@ord_no", If(sSONum, String.Empty)))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetServiceOrderDetails(ByVal sSONum As String) As SqlDataReader
        Try
            Dim strSql As String

            ' Joins the order to its customer on custm_code, so an order whose customer row is
            ' missing returns no rows. Name, phone and loyalty columns come from the customer;
            ' serial, model, loaner, attachment and workshop remark come from the order.
            strSql = "Select b.custm_name,b.phone1,a.mobile_slno,a.model_code,a.loaner_slno,a.atchmt,b.lty_point_acrd,a.custm_code,a.wksp_rmk,b.lty_per_mult"
            strSql = strSql & " from tbl_ser_order a, tbl_mst_customer b"
            strSql = strSql & " where(a.custm_code = b.custm_code) and  a.ord_no=@ord_no"

            Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@ord_no", If(sSONum, String.Empty)))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GetEstimateHdrRecords(ByVal sSONum As String) As SqlDataReader
        Try
            Dim strSql As String

            ' Returns the estimate's stored charge totals, discount and call-centre remark for the
            ' order. The reader is empty when the order has no estimate header.
            strSql = " select total_spares_charge,labour_charge,wksp_charge,maintenance_disc,callcenter_rmk"
            strSql = strSql & " from tbl_ser_ord_estimate_hdr"
            strSql = strSql & " where ord_no=@ord_no"

            Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@ord_no", If(sSONum, String.Empty)))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GetLoanerPhoneValue(ByVal serialNum As String) As SqlDataReader
        Try
            Dim strSql As String

            ' Finds the selling price of the stock item that tbl_gen_warranty links to the given
            ' phone serial number. No row comes back if the serial has no warranty record or its
            ' stock code is missing from the stock master.
            strSql = "select a.sel_price from tbl_mst_stock a,tbl_gen_warranty b where "
            strSql = strSql & " a.stk_code=b.stk_code and b.mobile_slno=@mobile_slno"

            Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@mobile_slno", If(serialNum, String.Empty)))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the passed header object from tbl_ser_invoice_hdr, using its inv_no as the key. It
    ''' returns True when the invoice is found; on False the object is left as it was.
    ''' </summary>
    Public Function LoadPrintHeader(ByRef oClsData As clsServiceInvoiceHdr) As Boolean
        Try

            Dim arParams(0) As SqlParameter
            Dim bResult As Boolean = False
            Dim objSRHdr As SqlDataReader
            Dim sbSQLString As New System.Text.StringBuilder

            ' A Nothing inv_no is sent as an empty string. That matches no invoice unless one is
            ' stored with an empty number, so the method returns False.
            arParams(0) = New SqlParameter("@inv_no", If(oClsData.inv_no, String.Empty))

            With sbSQLString
                .Append("SELECT I.inv_no, I.trn_dt, I.custm_code,I.mobile_slno,I.model_code,I.ord_no")
                .Append(", I.maintenance_disc,I.wksp_charge,I.labour_charge,I.loaner_phone_cost,I.spare_charge_total,I.shw_disc")
                .Append(", I.grand_total, I.redeem_amt, I.pmt_amt, I.cash")
                .Append(", I.earned_lty_pts, I.total_lty_pts, I.avail_kd, I.redeem_pts, I.pmt_mode")
                .Append(", I.src_code, I.src_gp_code, I.others, I.remarks, I.loc_code, I.user_code")
                ' Each description lookup is a scalar subquery wrapped in ISNULL, so a missing
                ' match gives an empty string and the invoice row is still returned. A subquery
                ' that matches more than one row makes SQL Server raise an error.
                .Append(", ISNULL((SELECT P.gp_desc FROM tbl_mst_group AS P WHERE UPPER(P.gp_code_def)='PAYC' AND P.gp_code=I.pmt_mode ),'') pmt_mode_desc")
                .Append(", ISNULL((SELECT G.gp_desc FROM tbl_mst_group AS G WHERE G.gp_code_def=I.src_code AND G.gp_code=I.src_gp_code ),'') src_code_desc")
                .Append(", ISNULL((SELECT GD.gp_desc_def FROM tbl_mst_group_def AS GD WHERE GD.gp_code_def=I.src_code),'') src_gp_code_desc")
                .Append(", ISNULL((SELECT L.loc_name FROM tbl_mst_location AS L WHERE L.loc_code=I.loc_code),'') loc_name")
                .Append(", ISNULL((SELECT U.user_name FROM tbl_mst_user AS U WHERE U.user_code=I.user_code),'') user_name")
                ' tech_rmk comes from the estimate header of the invoice's service order, matched
                ' on ord_no.
                .Append(", ISNull((SELECT QP.tech_rmk FROM tbl_ser_ord_estimate_hdr AS QP WHERE QP.ord_no=I.ord_no),'') tech_rmk")
                .Append(" FROM tbl_ser_invoice_hdr AS I WHERE I.inv_no = @inv_no")
            End With

            objSRHdr = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sbSQLString.ToString, arParams)
            ' The inner Finally closes the reader even if copying a column throws, so the reader
            ' does not stay open when an error is rethrown.
            Try
            ' Only the first row returned is copied into the object.
            If objSRHdr.Read() Then
                'Fill the header retaled fields
                With oClsData

                    .inv_no = objSRHdr("inv_no")
                    .trn_dt = objSRHdr("trn_dt")
                    .custm_code = objSRHdr("custm_code")
                    .mobile_slno = objSRHdr("mobile_slno")
                    .model_code = objSRHdr("model_code")
                    .maintenance_disc = objSRHdr("maintenance_disc")
                    .wksp_charge = objSRHdr("wksp_charge")
                    .labour_charge = objSRHdr("labour_charge")
                    .loaner_phone_cost = objSRHdr("loaner_phone_cost")
                    .spare_charge_total = objSRHdr("spare_charge_total")
                    .shw_disc = objSRHdr("shw_disc")
                    .redeem_amt = objSRHdr("redeem_amt")
                    .pmt_amt = objSRHdr("pmt_amt")
                    .cash = objSRHdr("cash")
                    .earned_lty_pts = objSRHdr("earned_lty_pts")
                    .total_lty_pts = objSRHdr("total_lty_pts")
                    .avail_kd = objSRHdr("avail_kd")
                    .redeem_pts = objSRHdr("redeem_pts")
                    .pmt_mode = objSRHdr("pmt_mode")
                    .src_code = objSRHdr("src_code")
                    .src_gp_code = objSRHdr("src_gp_code")
                    .others = objSRHdr("others")
                    .remarks = objSRHdr("remarks")
                    .loc_code = objSRHdr("loc_code")
                    .ord_no = objSRHdr("ord_no")
                    .grand_total = objSRHdr("grand_total")
                    If Not (objSRHdr("tech_rmk") Is DBNull.Value) Then
                        .tech_rmk = objSRHdr("tech_rmk")
                    Else
                        ' A null remark becomes an empty string, so tech_rmk is never left as
                        ' DBNull.
                        .tech_rmk = ""
                    End If
                    .user_code = objSRHdr("user_code")

                End With

                bResult = True
            End If
            Finally
            objSRHdr.Close()
            End Try
            Return bResult
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored lines of the invoice whose number is in oClsData. The object is passed
    ''' ByRef, but only its inv_no is read and nothing is written back.
    ''' </summary>
    Public Function listPrintDetails(ByRef oClsData As clsServiceInvoiceDet) As DataSet
        Try
            Dim strSql As String
            Dim dsrDetails As DataSet

            ' total_price is worked out per line as qty times price; for example, 3 at 4.25 gives
            ' 12.75. show_in_bill and chargeable are returned as stored and do not filter the
            ' lines.
            strSql = "SELECT  stk_code,stk_desc,show_in_bill,qty,price,chargeable,qty * price as total_price"
            strSql = strSql & " FROM tbl_ser_invoice_det "
            strSql = strSql & " WHERE inv_no= @inv_no"
            dsrDetails = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@inv_no", If(oClsData.inv_no, String.Empty)))
            Return dsrDetails

        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
