Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
''' <summary>
''' Reads one service order for inquiry in three parts: header, footer and body. Each part is
''' returned as an open SqlDataReader that the caller must close. Each method takes the order number
''' as a parameter, sends Nothing as an empty string, and passes failures to
''' fccException.GetErrorMessage before rethrowing.
''' </summary>
Public Class clsSerOrderInquiryHandler

#Region "ListData"
    ''' <summary>
    ''' Joins the order's header row to its warranty row by serial number and to its workshop
    ''' location. A row comes back only when a tbl_gen_Warranty row exists for the serial and the
    ''' workshop location has loc_type W or R; otherwise the reader is empty. The customer name
    ''' comes from a subquery that yields '' when the customer code has no match, and trn_dt is
    ''' returned as text in style 103, dd/mm/yyyy.
    ''' </summary>
    Public Function ListDataHeader(ByVal sSONum As String) As SqlDataReader
        Try
            Dim strSQL As String
            strSQL = " SELECT  SO.ord_no, ISNULL((SELECT custm_name from tbl_mst_customer where custm_code= SO.custm_code),'') custm_name, "
            strSQL &= " SO.billing_type,convert(varchar(10),SO.trn_dt,103) trn_dt,SO.status, LOC.loc_name,SO.ord_no_new ,SO.ord_no_prev, SO.custm_code,  SO.stk_code, SO.stk_desc,SO.mobile_slno,"
            strSQL &= " SO.model_code, SO.ser_sts, SO.estimate, SO.loaner_slno, SO.rpt_problem, SO.sympt_code1, SO.sympt_desc1, "
            strSQL &= " SO.sympt_code2, SO.sympt_desc2, SO.sympt_code3, SO.sympt_desc3, SO.sympt_code4, SO.sympt_desc4, SO.loc_code_deliv, "
            strSQL &= " SO.bt_no, SO.deliv_date, SO.atchmt, SO.remarks, SO.qlty_approved_status, SO.wksp_rmk, SO.tech_code, SO.ime_tech_code, SO.status, SO.logistic_rmk, "
            strSQL &= " GW.fcc_set, GW.void_wty, GW.wty_start_dt, GW.wty_end_dt, GW.last_ser_inv_no,"
            strSQL &= " SO.sympt_desc1, SO.sympt_code1,  SO.sympt_desc2, SO.sympt_code2 ,"
            strSQL &= " SO.sympt_desc3, SO.sympt_code3 , SO.sympt_desc4, SO.sympt_code4 "
            strSQL &= " FROM tbl_ser_Order SO, tbl_gen_Warranty GW, tbl_mst_location LOC"
            strSQL &= " WHERE GW.mobile_slno=SO.mobile_slno and SO.wksp_code = LOC.loc_code and (LOC.loc_type='W' or LOC.loc_type='R')and SO.Ord_no=@ord_no"

            Dim param As New SqlParameter("@ord_no", If(sSONum, ""))
            ListDataHeader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)

            Return ListDataHeader
        Catch ex As Exception

            Dim theError As New fccException
            Dim strMessage As String

            strMessage = " Listing data for service order header "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns the estimate header's figures and remarks for the order, with wksp_rmk,
    ''' qlty_approved_status and boxno taken from tbl_ser_order. The comma join returns nothing
    ''' unless both the estimate header and the order exist.
    ''' </summary>
    Public Function ListDataFooter(ByVal sSONum As String) As SqlDataReader
        Try
            Dim strSQL As String
            strSQL = "SELECT OEH.ord_no,sw_ver_old, sw_ver_new, ser_code, ser_level, wksp_charge, maintenance_disc, labour_charge, total_spares_charge, "
            strSQL = strSQL & " tech_rmk, supervisor_rmk,  callcenter_rmk, custm_approved, qlty_rmk, qlty_failed_count,ORD.wksp_rmk "
            strSQL = strSQL & ", ORD.qlty_approved_status, ORD.boxno FROM" _
                     & " tbl_ser_ord_estimate_hdr OEH, tbl_ser_order ORD" _
                     & " WHERE OEH.ord_no = ORD.ord_no and OEH.ord_no=@ord_no"
            Dim param As New SqlParameter("@ord_no", If(sSONum, ""))
            ListDataFooter = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)

            Return ListDataFooter
        Catch ex As Exception

            Dim theError As New fccException
            Dim strMessage As String

            strMessage = " Listing data for service order footer "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns active estimate lines with symptom, fault and part descriptions. The group joins are
    ''' inner, so lines whose symptom or fault code has no 'symp' or 'faul' group row are omitted.
    ''' The stock join is outer, so part_desc is null for an unknown part. The filter matches
    ''' clsSerOrdEstimateDetHandler.listdata, but the column list is shorter.
    ''' </summary>
    Public Function ListDataBody(ByVal sSONum As String) As SqlDataReader
        Try
            Dim strSQL As String
            strSQL = "SELECT  SOD.line_no, SOD.sympt_code AS sympt_code,SYMP.gp_desc AS sympt_desc, SOD.fault_code,FAT.gp_desc AS fault_Desc,SOD.key_repair, SOD.part_code,STK.stk_desc AS part_desc , SOD.qty_estimate, "
            strSQL = strSQL & "  SOD.qty_received, SOD.spares_charge,SOD.chargeable,SOD.show_in_bill, SOD.CCT, SOD.repair_module "
            strSQL = strSQL & " FROM tbl_ser_ord_estimate_det SOD INNER JOIN tbl_mst_group SYMP ON SOD.sympt_code = SYMP.gp_code "
            strSQL = strSQL & "  INNER JOIN tbl_mst_group FAT ON  SOD.fault_code = FAT.gp_code LEFT OUTER JOIN tbl_mst_stock STK ON SOD.part_code = STK.stk_code "
            strSQL = strSQL & " WHERE SYMP.gp_code_def = 'symp' AND FAT.gp_code_def = 'faul' AND SOD.active = 'Y' AND SOD.ord_no = @ord_no"

            Dim param As New SqlParameter("@ord_no", If(sSONum, ""))
            ListDataBody = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)

            Return ListDataBody

        Catch ex As Exception

            Dim theError As New fccException
            Dim strMessage As String

            strMessage = " Listing data for service order body "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try

    End Function
#End Region


End Class
