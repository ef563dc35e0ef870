Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Public Class clsSerStatusHistoryInquiryHandler

    ''' <summary>
    ''' Returns every status row of the order with its login and logout times. dept falls back to ''
    ''' when department is null. The column named user_code actually carries the user's name from
    ''' tbl_mst_user, or '' when the code has no user. A Nothing order number is sent as an empty
    ''' string.
    ''' </summary>
    Public Function listData(ByVal strServiceOrderNo As String) As DataSet
        Try
            Dim strSQL As String
            Dim ds As DataSet
            strSQL = "SELECT created_dt as login_dt,Isnull((department),'') as dept, isnull((select user_name from tbl_mst_user as MU where MU.user_code = ORD.user_code),'') as user_code, logout_dt FROM tbl_ser_order_status as ORD WHERE ord_no =@ord_no"
            Dim param As New SqlParameter("@ord_no", If(strServiceOrderNo, ""))
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
            Return ds
        Catch ex As Exception
            Dim theError As New fccException
            Dim strMessage As String = " Listing data for checking status of the service Order "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

#Region "CheckForSerNum"
    ''' <summary>
    ''' Returns how many tbl_ser_order rows have the given order number, so 0 means the order does
    ''' not exist. The scalar is converted implicitly to Integer, and a Nothing order number is sent
    ''' as an empty string.
    ''' </summary>
    Public Function CheckForSOrdNo(ByVal sOrdNo As String) As Integer
        Try

            Dim strSQL As String = "SELECT COUNT(*) FROM tbl_ser_order WHERE ord_no=@ord_no"
            Dim param As New SqlParameter("@ord_no", If(sOrdNo, ""))
            Dim iRetVal As Integer = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)

            Return iRetVal
        Catch ex As Exception

            Dim theError As New fccException
            Dim strMessage As String

            strMessage = " Checking if serial number exists or not "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function
#End Region
End Class
