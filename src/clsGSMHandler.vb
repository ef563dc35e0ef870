' Saves and reads back service transaction headers and their detail lines, using the database
' named by the session's "DBConnection" app setting. InsertData passes a header object and a
' details structure to a stored procedure. The new transaction number and the procedure's status
' code come back through the ByRef structure. LoadData fills a header object from the row matching
' its gsm_no, adding lookup descriptions. listInquirySearch returns the header numbers that match
' an inquiry object's filters, and listDetailsData returns the detail lines for the single number
' held in such an object. Every method reads HttpContext.Current.Session, so each needs a live web
' request with a session.
Imports System
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data
Imports system.Data.Sqlclient
Imports System.Web
Imports System.Text
Imports Microsoft.VisualBasic
Imports RenleTec.clsShowroom

Public Class clsGSMHandler

    ''' <summary>
    ''' Sends 22 parameters (indices 0 to 21): 20 inputs, one output and one return value. Because
    ''' oStructDetails is ByRef, the caller's structure gets trn_no and return_value. The Boolean is
    ''' True when ExecuteNonQuery reports a nonzero count; a count of -1 also gives True, since only
    ''' 0 gives False.
    ''' </summary>
    Public Function InsertData(ByVal oClsGSMHeader As clsGSMHeader, ByRef oStructDetails As structDetails) As Boolean
        Try
            Dim blnRetVal As Boolean

            Dim arParams(21) As SqlClient.SqlParameter
            arParams(0) = New SqlClient.SqlParameter("@custm_code", oClsGSMHeader.custm_code)
            arParams(1) = New SqlClient.SqlParameter("@total_bill_amt", oClsGSMHeader.total_bill_amt)
            arParams(2) = New SqlClient.SqlParameter("@total_paid_amt", oClsGSMHeader.total_paid_amt)
            arParams(3) = New SqlClient.SqlParameter("@pmt_amt", oClsGSMHeader.pmt_amt)
            arParams(4) = New SqlClient.SqlParameter("@redeem", oClsGSMHeader.redeem)
            arParams(5) = New SqlClient.SqlParameter("@cash", oClsGSMHeader.cash)
            arParams(6) = New SqlClient.SqlParameter("@earned_lty_pts", oClsGSMHeader.earned_lty_pts)
            arParams(7) = New SqlClient.SqlParameter("@total_lty_pts", oClsGSMHeader.total_lty_pts)
            arParams(8) = New SqlClient.SqlParameter("@redeem_pts", oClsGSMHeader.redeem_pts)
            arParams(9) = New SqlClient.SqlParameter("@avail_kd", oClsGSMHeader.avail_kd)
            arParams(10) = New SqlClient.SqlParameter("@pmt_mode", oClsGSMHeader.pmt_mode)
            arParams(11) = New SqlClient.SqlParameter("@src_code", oClsGSMHeader.src_code)
            arParams(12) = New SqlClient.SqlParameter("@src_gp_code", oClsGSMHeader.src_gp_code)
            arParams(13) = New SqlClient.SqlParameter("@others", oClsGSMHeader.others)
            arParams(14) = New SqlClient.SqlParameter("@remarks", oClsGSMHeader.remarks)
            arParams(15) = New SqlClient.SqlParameter("@loc_code", oClsGSMHeader.loc_code)
            arParams(16) = New SqlClient.SqlParameter("@user_code", oClsGSMHeader.user_code)
            arParams(17) = New SqlClient.SqlParameter("@details", oStructDetails.details)
            arParams(18) = New SqlClient.SqlParameter("@transaction_type", oStructDetails.trn_type)
            ' cash_custm_code is converted to a 32-bit integer before the call, so a value
            ' Convert.ToInt32 cannot handle throws here and the procedure never runs.
            arParams(19) = New SqlClient.SqlParameter("@cash_custm_code", Convert.ToInt32(oStructDetails.cash_custm_code))
            ' The procedure writes the generated transaction number into this output slot, which
            ' holds at most 10 characters.
            arParams(20) = New SqlClient.SqlParameter("@gsm_no", Data.SqlDbType.VarChar, 10)
            arParams(20).Direction = ParameterDirection.Output
            ' The ReturnValue direction receives the procedure's RETURN code as a 64-bit integer,
            ' independent of the rows-affected count used for blnRetVal.
            arParams(21) = New SqlClient.SqlParameter("return_val", Data.SqlDbType.BigInt)
            arParams(21).Direction = ParameterDirection.ReturnValue

            blnRetVal = (SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_gsm_services", arParams) <> 0)

            ' Output and return values are readable only after execution finishes. ToString turns
            ' an unset (DBNull) output into an empty string rather than throwing.
            oStructDetails.trn_no = arParams(20).Value.ToString
            oStructDetails.return_value = arParams(21).Value.ToString

            ' The status is tested only after both values have been copied into the caller's
            ' structure, so even when this throws, the caller still holds the returned number and
            ' code. For example, a procedure returning -1 gives "-1", which is below 0 and raises
            ' ApplicationException; a return of 0 or above lets blnRetVal through.
            If (oStructDetails.return_value < 0) Then
                Throw New ApplicationException()
            End If

            Return blnRetVal

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Uses oClsData.gsm_no as the key and overwrites every header and description field when a row
    ''' is found. It returns False and leaves the object's fields unchanged when no row matches.
    ''' </summary>
    Public Function LoadData(ByRef oClsData As clsGSMHeader) As Boolean
        Try

            Dim strSQL As StringBuilder = New StringBuilder
            Dim blnIsDataLoaded As Boolean = False

            With strSQL

                .Append("SELECT G.gsm_no, G.trn_dt, G.custm_code, G.total_bill_amt, G.total_paid_amt, G.pmt_amt,")
                .Append("G.redeem, G.cash, G.earned_lty_pts, G.total_lty_pts, G.redeem_pts, G.avail_kd, G.pmt_mode,")
                .Append("G.src_code, G.src_gp_code, G.others, G.remarks, G.loc_code, G.user_code ")
                ' Each lookup is wrapped in ISNULL(...,''), so a missing master row gives an empty
                ' description instead of DBNull. Assigning DBNull to a String field would throw.
                ' The payment-mode text comes from group rows whose definition code, uppercased,
                ' is 'PAYC'.
                .Append(", ISNULL((SELECT P.gp_desc FROM tbl_mst_group AS P WHERE UPPER(P.gp_code_def)='PAYC' AND P.gp_code=G.pmt_mode ),'') pmt_mode_desc")
                .Append(", ISNULL((SELECT GP.gp_desc FROM tbl_mst_group AS GP WHERE GP.gp_code_def=G.src_code AND GP.gp_code=G.src_gp_code ),'') src_code_desc")
                ' Unlike src_code_desc, this column reads the definition-level description keyed
                ' only by src_code; src_gp_code plays no part in it.
                .Append(", ISNULL((SELECT GD.gp_desc_def FROM tbl_mst_group_def AS GD WHERE GD.gp_code_def=G.src_code),'') src_gp_code_desc")
                .Append(", ISNULL((SELECT L.loc_name FROM tbl_mst_location AS L WHERE L.loc_code=G.loc_code),'') loc_name")
                .Append(", ISNULL((SELECT U.user_name FROM tbl_mst_user AS U WHERE U.user_code=G.user_code),'') user_name")

                .Append(" FROM tbl_sal_gsm_hdr AS G WHERE G.gsm_no = @gsm_no")

            End With

            Dim arParams(0) As SqlClient.SqlParameter
            ' A Nothing gsm_no is sent as an empty string, so the parameter always carries a
            ' value.
            arParams(0) = New SqlClient.SqlParameter("@gsm_no", If(oClsData.gsm_no, String.Empty))

            Dim dtrData As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL.ToString, arParams)

            If dtrData.Read Then

                With oClsData
                    .gsm_no = dtrData("gsm_no")
                    .trn_dt = dtrData("trn_dt")
                    .custm_code = dtrData("custm_code")
                    .total_bill_amt = dtrData("total_bill_amt")
                    .total_paid_amt = dtrData("total_paid_amt")
                    .pmt_amt = dtrData("pmt_amt")
                    .redeem = dtrData("redeem")
                    .cash = dtrData("cash")
                    .earned_lty_pts = dtrData("earned_lty_pts")
                    .total_lty_pts = dtrData("total_lty_pts")
                    .redeem_pts = dtrData("redeem_pts")
                    .avail_kd = dtrData("avail_kd")
                    .pmt_mode = dtrData("pmt_mode")
                    .src_code = dtrData("src_code")
                    .src_gp_code = dtrData("src_gp_code")
                    .others = dtrData("others")
                    .remarks = dtrData("remarks")
                    .loc_code = dtrData("loc_code")
                    .user_code = dtrData("user_code")

                    .pmt_mode_desc = dtrData("pmt_mode_desc")
                    .src_code_desc = dtrData("src_code_desc")
                    .src_gp_code_desc = dtrData("src_gp_code_desc")
                    .loc_name = dtrData("loc_name")
                    .user_name = dtrData("user_name")
                End With
                blnIsDataLoaded = True
            End If
            dtrData.Close()

            Return blnIsDataLoaded
        Catch ex As Exception
            Dim ErrMsg As String = " :- GSM Load."
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns distinct header number, date and location name. DISTINCT is needed because the inner
    ''' join to the detail table repeats a header once per detail line, and a header is kept when
    ''' any one of its lines matches the detail filters.
    ''' </summary>
    Public Function listInquirySearch(ByVal oClsInquiry As clsShowroomInquiry) As DataSet
        Try
            Dim strSQL As StringBuilder = New StringBuilder
            Dim lstParams As New List(Of SqlClient.SqlParameter)

            With strSQL
                .Append("SELECT DISTINCT H.gsm_no, H.trn_dt, ISNULL((SELECT L.loc_name FROM tbl_mst_location AS L WHERE L.loc_code = H.loc_code),'') loc_name FROM tbl_sal_gsm_hdr AS H INNER JOIN tbl_sal_gsm_det AS D ON H.gsm_no=D.gsm_no")

                ' The customer table is joined only when a name or phone filter is set. Those are
                ' the only conditions that reference alias C, so they would fail without the join,
                ' while other searches avoid the extra join.
                Dim ifCustomerJoin As Boolean = ((oClsInquiry.custm_name <> String.Empty) Or _
                (oClsInquiry.custm_phone <> String.Empty))
                If (ifCustomerJoin) Then
                    .Append(" INNER JOIN tbl_mst_customer AS C ON C.custm_code=H.custm_code ")
                End If

                .Append(" WHERE")
                ' Both bounds are inclusive and compare only the date part. CONVERT style 120 cut
                ' to 10 characters gives yyyy-mm-dd, and the .NET format produces the same
                ' fixed-width text, so string order equals date order.
                .Append(" CONVERT(varchar(10), H.trn_dt, 120)>='" & oClsInquiry.trn_dt_from.ToString("yyyy-MM-dd") & "'")
                .Append(" AND CONVERT(varchar(10), H.trn_dt, 120)<='" & oClsInquiry.trn_dt_to.ToString("yyyy-MM-dd") & "'")

                ' Each text filter is a substring match. For example, a loc_code of "1" matches
                ' every location code containing a 1, not only code 1.
                If (oClsInquiry.loc_code <> String.Empty) Then
                    .Append(" AND H.loc_code LIKE '%' + @loc_code + '%'")
                    lstParams.Add(New SqlClient.SqlParameter("@loc_code", oClsInquiry.loc_code))
                End If
                If (oClsInquiry.custm_code <> String.Empty) Then
                    .Append(" AND H.custm_code LIKE '%' + @custm_code + '%'")
                    lstParams.Add(New SqlClient.SqlParameter("@custm_code", oClsInquiry.custm_code & ""))
                End If
                If (oClsInquiry.trn_no <> String.Empty) Then
                    .Append(" AND H.gsm_no LIKE '%' + @gsm_no + '%'")
                    lstParams.Add(New SqlClient.SqlParameter("@gsm_no", oClsInquiry.trn_no))
                End If
                If (oClsInquiry.custm_name <> String.Empty) Then
                    .Append(" AND C.custm_name LIKE '%' + @custm_name + '%'")
                    lstParams.Add(New SqlClient.SqlParameter("@custm_name", oClsInquiry.custm_name))
                End If
                If (oClsInquiry.custm_phone <> String.Empty) Then
                    .Append(" AND C.phone1  LIKE '%' + @custm_phone + '%'")
                    lstParams.Add(New SqlClient.SqlParameter("@custm_phone", oClsInquiry.custm_phone))
                End If
                If (oClsInquiry.bill_no <> String.Empty) Then
                    .Append(" AND D.bill_no  LIKE '%' + @bill_no + '%'")
                    lstParams.Add(New SqlClient.SqlParameter("@bill_no", oClsInquiry.bill_no))
                End If
                If (oClsInquiry.mobile_slno <> String.Empty) Then
                    .Append(" AND D.mobile_no  LIKE '%' + @mobile_slno + '%'")
                    lstParams.Add(New SqlClient.SqlParameter("@mobile_slno", oClsInquiry.mobile_slno))
                End If
                ' The amount bounds stay strings when bound, so the comparison with paid_amt
                ' relies on the server's type conversion; both bounds are inclusive.
                If (oClsInquiry.amt_from <> String.Empty) Then
                    .Append(" AND D.paid_amt >= @amt_from")
                    lstParams.Add(New SqlClient.SqlParameter("@amt_from", oClsInquiry.amt_from))
                End If
                If (oClsInquiry.amt_to <> String.Empty) Then
                    .Append(" AND D.paid_amt  <= @amt_to")
                    lstParams.Add(New SqlClient.SqlParameter("@amt_to", oClsInquiry.amt_to))
                End If
                .Append(" ORDER BY H.gsm_no")
            End With


            Dim ds As DataSet
            ' When no optional filter is set, the parameter array is empty and only the inline
            ' date range limits the rows.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL.ToString, lstParams.ToArray)

            Return ds
        Catch ex As Exception
            Dim ErrMsg As String = " :- GSM inquiry search."
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Treats the inquiry's trn_no as an exact gsm_no key, unlike the substring match in
    ''' listInquirySearch. A Nothing value is sent as an empty string.
    ''' </summary>
    Public Function listDetailsData(ByVal oClsInquiry As clsShowroomInquiry) As DataSet
        Try

            Dim strSQL As String = "SELECT gsm_no, bill_no, mobile_no, bill_amt, paid_amt FROM tbl_sal_gsm_det WHERE gsm_no=@gsm_no"
            Dim arParams(0) As SqlClient.SqlParameter
            arParams(0) = New SqlClient.SqlParameter("@gsm_no", If(oClsInquiry.trn_no, String.Empty))
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, arParams)
            Return ds
        Catch ex As Exception
            Dim ErrMsg As String = " :- GSM list data."
            Throw ex
        End Try
    End Function

End Class
