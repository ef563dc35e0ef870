' Reads service invoice data for display: the swap serial recorded for an order, one invoice
' header row enriched by lookups into order, group and model tables, and the invoice's detail
' lines. Each method builds a parameterized text query and takes its connection string from the
' appSettings key named by the session's DBConnection value. Errors are logged through
' fccException and then rethrown. The two methods that return readers hand back open
' SqlDataReaders, so the caller must read and close them.
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web
Public Class clsSerInvoiceInquiryHandler
    Public Function GetSwapSlno(ByVal strOrdNo As String) As String
        Try
            Dim strSql As String = "SELECT swap_mobile_slno FROM tbl_ser_swap_isu where ord_no =@ord_no"
            Dim spParams(0) As SqlParameter
            ' A Nothing order number is sent as an empty string, so the query still runs and
            ' matches only orders whose ord_no is empty.
            spParams(0) = New SqlParameter("@ord_no", If(strOrdNo, String.Empty))
            ' ExecuteScalar yields the first column of the first row as Object, which VB converts
            ' implicitly to the String return type.
            Return SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql, spParams)
        Catch ex As Exception
            Dim objException As New fccException
            Dim strXMLError As String = " Listing data "
            objException.GetErrorMessage(ex, strXMLError)
            Throw ex
        End Try
    End Function
    Public Function listData(ByVal strInvNo As String) As SqlDataReader
        Try
            ' Each lookup column is a correlated scalar subquery, so a header with an unmatched
            ' code still comes back, with NULL in that column. src_gp_code is matched on both the
            ' group code and the definition code.
            Dim strSql As String = "SELECT IH.inv_no, IH.mobile_slno, IH.model_code, IH.ord_no, IH.custm_code, IH.custm_name, IH.phone1,(select gp_desc_def from tbl_mst_group_def where gp_code_def=IH.src_code) as src_code, "
            strSql += "(select gp_desc from tbl_mst_group where gp_code=IH.src_gp_code and gp_code_def=IH.src_code) as src_gp_code, (SELECT gp_desc FROM tbl_mst_group where gp_code=IH.pmt_mode and gp_code_def='PAYC') as pmt_mode, "
            ' ISNULL turns a missing order or a NULL loaner serial into '', while swapstatus stays
            ' NULL when no order row exists.
            strSql += " ISNULL((SELECT ORD.loaner_slno FROM tbl_ser_order ORD WHERE IH.ord_no=ORD.ord_no),'') as loaner_slno,(SELECT ORD1.swap_status FROM tbl_ser_order ORD1 WHERE IH.ord_no=ORD1.ord_no) as swapstatus, "
            ' The model_cross_sel subquery has no alias, so readers must fetch it by ordinal.
            ' Counting from inv_no at 0, it is column 21.
            strSql += " IH.loaner_phone_returned, IH.earned_lty_pts, IH.total_lty_pts,IH.redeem_pts, IH.avail_kd,IH.wksp_charge, IH.labour_charge, IH.maintenance_disc,IH.loaner_phone_cost,(SELECT mod.model_cross_sel FROM tbl_mst_model mod WHERE IH.model_code=mod.model_code), "
            ' total_kd is summed in SQL: pmt_amt 10 and cash 5 give 15, and if either is NULL the
            ' total is NULL.
            strSql += " IH.spare_charge_total, IH.shw_disc, IH.grand_total, IH.redeem_amt,IH.pmt_amt, IH.cash, (IH.pmt_amt + IH.cash) as total_kd , IH.remarks,"
            strSql += " (SELECT  wksp_rmk FROM tbl_ser_order where IH.ord_no = tbl_ser_order.ord_no) as workshopremarks,(SELECT  atchmt FROM tbl_ser_order where IH.ord_no = tbl_ser_order.ord_no) as atchmt "
            strSql += " FROM tbl_ser_invoice_hdr IH where IH.inv_no = @inv_no"
            Dim spParams(0) As SqlParameter
            spParams(0) = New SqlParameter("@inv_no", If(strInvNo, String.Empty))

            ' The reader is returned still open, so the caller owns it and must close it to
            ' release the connection.
            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql, spParams)
        Catch ex As Exception
            Dim objException As New fccException
            Dim strXMLError As String = " Listing data "
            objException.GetErrorMessage(ex, strXMLError)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the invoice's detail lines in whatever order the server yields, since there is no
    ''' ORDER BY. An unknown invoice number gives an empty reader.
    ''' </summary>
    Public Function listDataForTable(ByVal strInvNo As String) As SqlDataReader
        Try
            Dim strSql As String = "select SI.stk_code, SI.stk_desc, SI.qty , SI.price  from tbl_ser_invoice_det SI where SI.inv_no=@inv_no"
            Dim spParams(0) As SqlParameter
            spParams(0) = New SqlParameter("@inv_no", If(strInvNo, String.Empty))
            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql, spParams)
        Catch ex As Exception
            Dim objException As New fccException
            Dim strXMLError As String = " Listing data "
            objException.GetErrorMessage(ex, strXMLError)
            Throw ex
        End Try
    End Function
End Class
