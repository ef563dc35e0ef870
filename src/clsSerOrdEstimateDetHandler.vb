Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
''' <summary>
''' Reads the estimate detail lines of a service order from tbl_ser_ord_estimate_det. Both methods
''' keep only lines with active = 'Y', take the order number as a parameter, and send Nothing as an
''' empty string.
''' </summary>
Public Class clsSerOrdEstimateDetHandler
    ''' <summary>
    ''' Returns an open SqlDataReader that the caller must read and close. Symptom and fault codes
    ''' are inner-joined to tbl_mst_group rows of type 'symp' and 'faul', so a line whose code has
    ''' no such group row is left out. The stock join is outer, so a line with an unknown part still
    ''' appears, with a null part_desc.
    ''' </summary>
    Public Function listdata(ByVal sSONum As String) As SqlDataReader
        Dim strSQL As String
        strSQL = "SELECT SOD.line_no, SOD.ord_no, SOD.sympt_code, SYMP.gp_desc AS sympt_desc, SOD.fault_code, FAT.gp_desc AS fault_Desc, SOD.part_code, "
        strSQL = strSQL & " STK.stk_desc AS part_desc, SOD.model_code, SOD.key_repair, SOD.qty_estimate, SOD.qty_received, SOD.spares_charge, SOD.CCT, "
        strSQL = strSQL & " SOD.repair_module, SOD.chargeable, SOD.show_in_bill, SOD.billing_type, SOD.active, SOD.loc_code "
        strSQL = strSQL & " FROM tbl_ser_ord_estimate_det SOD INNER JOIN "
        strSQL = strSQL & " tbl_mst_group SYMP ON SOD.sympt_code = SYMP.gp_code INNER JOIN "
        strSQL = strSQL & " tbl_mst_group FAT ON SOD.fault_code = FAT.gp_code LEFT OUTER JOIN "
        strSQL = strSQL & " tbl_mst_stock STK ON SOD.part_code = STK.stk_code "
        strSQL = strSQL & " WHERE SYMP.gp_code_def = 'symp' AND FAT.gp_code_def = 'faul' AND SOD.active = 'Y' AND SOD.ord_no = @ord_no"
        Dim sql As String = strSQL
        Dim param As New SqlParameter("@ord_no", If(sSONum, ""))
        listdata = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, param)
    End Function

    ''' <summary>
    ''' Returns a DataSet of lines still awaiting parts, where qty_request is qty_estimate minus
    ''' qty_received. For example, 3 estimated and 1 received gives 2, while 2 and 2 gives 0 and the
    ''' line is dropped. The comma join to tbl_mst_stock acts as an inner join, so lines whose
    ''' part_code has no stock row are excluded.
    ''' </summary>
    Public Function ListDataforSONum(ByVal sSONum As String) As DataSet
        Dim strSQL As String
        strSQL = "SELECT SO.line_no, SO.ord_no, SO.part_code,STK.stk_desc, SO.model_code, "
        strSQL = strSQL & " SO.qty_estimate, SO.qty_received,SO.qty_estimate - SO.qty_received as qty_request, SO.spares_charge, SO.active, SO.loc_code "
        strSQL = strSQL & " FROM tbl_ser_ord_estimate_det SO, tbl_mst_stock STK "
        strSQL = strSQL & " WHERE SO.active='Y' AND STK.stk_code=SO.part_code AND (SO.qty_estimate - SO.qty_received)<> 0 AND SO.ord_no=@ord_no "
        Dim param As New SqlParameter("@ord_no", If(sSONum, ""))
        ListDataforSONum = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
    End Function
End Class
