Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Public Class clsSerOrdEstimateHdrHandler
    ''' <summary>
    ''' Returns an open SqlDataReader, which the caller must close, holding the estimate header of
    ''' one order plus logistic_rmk from tbl_ser_order. The comma join needs a matching
    ''' tbl_ser_order row, so an estimate header without its order yields no row. A Nothing order
    ''' number is sent as an empty string.
    ''' </summary>
    Public Function listdata(ByVal sSONum As String) As SqlDataReader
        Dim strSQL As String
        strSQL = "SELECT hdr.ord_no, hdr.sw_ver_old, hdr.sw_ver_new, hdr.ser_code, hdr.ser_level, hdr.maintenance_disc, hdr.wksp_charge, hdr.labour_charge,"
        strSQL = strSQL & " hdr.total_spares_charge, hdr.custm_approved, hdr.qlty_failed_count, hdr.ime_status, hdr.tech_rmk,"
        strSQL = strSQL & " hdr.tech_ime_rmk, hdr.supervisor_rmk, hdr.callcenter_rmk, hdr.qlty_rmk, hdr.sticker_Y_N, hdr.loc_code, hdr.user_code ,ser.logistic_rmk"
        strSQL = strSQL & " FROM tbl_ser_ord_estimate_hdr as hdr,tbl_ser_order as ser WHERE ser.ord_no=hdr.ord_no"
        strSQL = strSQL & " and hdr.ord_no=@ord_no"
        Dim param As New SqlParameter("@ord_no", If(sSONum, ""))
        listdata = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
    End Function
End Class
