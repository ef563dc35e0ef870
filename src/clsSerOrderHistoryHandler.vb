Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Configuration

''' <summary>
''' Queries service orders by serial number, by workshop and by date range. Every method reads its
''' connection string from the app setting named by the session entry DBConnection. On failure it
''' passes the exception and a context label to fccException.GetErrorMessage and rethrows it.
''' </summary>
Public Class clsSerOrderHistoryHandler

    Public Function ListData(ByVal strSerialNo As String) As DataSet
        Dim param As SqlParameter
        Try
            param = New SqlParameter("@mobile_slno", strSerialNo)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_List_Ser_Order_History", param)
            Return ds
        Catch ex As Exception
            Dim theError As New fccException
            Dim strMessage As String = " Listing data for looking at service order history "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' For each order from the given workshops created in the date range, returns the minutes spent
    ''' in each status plus a per-order total row. strWksp_code is a comma-separated list of codes,
    ''' each optionally wrapped in single quotes.
    ''' </summary>
    Public Function serServiceHistory(ByVal strWksp_code As String, ByVal strFromDate As String, ByVal strtoDate As String) As DataSet
        Try
            Dim strSQL As String = ""
            Dim paramList As New List(Of SqlParameter)
            ' The code list is turned into parameter placeholders before any SQL is built. The
            ' same paramList later receives the two date parameters; the workshop names are
            ' numbered @wksp_code0, @wksp_code1 and so on, so they never clash with @from_dt or
            ' @to_dt.
            strWksp_code = WorkshopInList(strWksp_code, paramList)

            strSQL &= " SELECT  orders.ord_no , isnull(status.status,100) status  , "
            ' The CASE turns the numeric status into a label. A status outside 1 to 21 falls to
            ' 'Total', and so does the rollup subtotal, whose status is null.
            strSQL &= "  (case status.status    when 1 then 'Showroom' when 2 then 'Forward Driver' "
            strSQL &= " when 3 then 'Logistics In' when 4 then 'Technician' when 5 then 'Technician Rejected' "
            strSQL &= " when 6 then 'Supervisor' 	when 7 then 'Change Technician' when 8 then 'Call Center' "
            strSQL &= " when 9 then 'Stores' 		when 10 then 'EMI-Technician' 	when 11 then 'Quality' "
            strSQL &= " when 12 then 'Logistics Out' when 13 then 'Return Driver'"
            strSQL &= " when 14 then 'Finished Showroom' when 15 then 'Closed'"
            strSQL &= " when 16 then 'IME Technician' when 17 then 'Change Workshop'"
            strSQL &= " when 18 then 'Closed Forcibly' when 19 then 'Technician-Allocated'"
            strSQL &= " when 20 then 'Quality Waiting' when 21 then 'Logistics Waiting'"
            ' Minutes per status are summed from created_dt to logout_dt, and a stay with no
            ' logout_dt gives a null difference that counts as 0. ISNULL(status,100) marks the
            ' rollup subtotal, so each per-order total appears as status 100 labelled 'Total'.
            strSQL &= " else 'Total' end) status_name ,  sum(isnull(datediff (minute , status.created_dt,status.logout_dt) ,0)) minutes "
            strSQL &= "  FROM   tbl_ser_order_status status inner join "
            strSQL &= " 	tbl_ser_order orders on (status . ord_no = orders.ord_no) left outer join "
            strSQL &= " 	tbl_mst_user usr on (status.user_code = usr.user_code)"

            strSQL &= " WHERE   orders.wksp_code in (" & strWksp_code & ")"
            ' Style 102 reads the dates as yyyy.mm.dd. Adding 1 to the converted to-date moves the
            ' upper bound to midnight of the following day, so orders created at any time on the
            ' to-date are included, as are any created exactly at that next midnight.
            strSQL &= "  and   convert(datetime,orders.trn_dt,102) between convert(datetime,@from_dt,102) and convert(datetime,@to_dt,102) + 1"

            ' WITH ROLLUP adds one subtotal row per order, with a null status, and one grand-total
            ' row, with a null ord_no. The HAVING clause removes only the grand total.
            strSQL &= " group by orders.ord_no , status.status with rollup "
            strSQL &= " having orders.ord_no is not null"

            ' The from and to strings go through clsCommonFunctions.InvertDateMonth before
            ' binding, and a Nothing result is sent as an empty string.
            paramList.Add(New SqlParameter("@from_dt", If(clsCommonFunctions.InvertDateMonth(strFromDate), "")))
            paramList.Add(New SqlParameter("@to_dt", If(clsCommonFunctions.InvertDateMonth(strtoDate), "")))
            Dim params() As SqlParameter = paramList.ToArray()

            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, params)

            Return ds
        Catch ex As Exception
            Dim theError As New fccException
            Dim strMessage As String = " Listing data for looking at service order history "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Builds the same statement and parameters as serServiceHistory, line for line, and returns a
    ''' DataSet of the same shape.
    ''' </summary>
    Public Function serServiceHistory2008(ByVal strWksp_code As String, ByVal strFromDate As String, ByVal strtoDate As String) As DataSet
        Try
            Dim strSQL As String = ""
            Dim paramList As New List(Of SqlParameter)
            strWksp_code = WorkshopInList(strWksp_code, paramList)

            strSQL &= " SELECT  orders.ord_no , isnull(status.status,100) status  , "
            strSQL &= "  (case status.status    when 1 then 'Showroom' when 2 then 'Forward Driver' "
            strSQL &= " when 3 then 'Logistics In' when 4 then 'Technician' when 5 then 'Technician Rejected' "
            strSQL &= " when 6 then 'Supervisor' 	when 7 then 'Change Technician' when 8 then 'Call Center' "
            strSQL &= " when 9 then 'Stores' 		when 10 then 'EMI-Technician' 	when 11 then 'Quality' "
            strSQL &= " when 12 then 'Logistics Out' when 13 then 'Return Driver'"
            strSQL &= " when 14 then 'Finished Showroom' when 15 then 'Closed'"
            strSQL &= " when 16 then 'IME Technician' when 17 then 'Change Workshop'"
            strSQL &= " when 18 then 'Closed Forcibly' when 19 then 'Technician-Allocated'"
            strSQL &= " when 20 then 'Quality Waiting' when 21 then 'Logistics Waiting'"
            strSQL &= " else 'Total' end) status_name ,  sum(isnull(datediff (minute , status.created_dt,status.logout_dt) ,0)) minutes "
            strSQL &= "  FROM   tbl_ser_order_status status inner join "
            strSQL &= " 	tbl_ser_order orders on (status . ord_no = orders.ord_no) left outer join "
            strSQL &= " 	tbl_mst_user usr on (status.user_code = usr.user_code)"

            strSQL &= " WHERE   orders.wksp_code in (" & strWksp_code & ")"
            strSQL &= "  and   convert(datetime,orders.trn_dt,102) between convert(datetime,@from_dt,102) and convert(datetime,@to_dt,102) + 1"

            strSQL &= " group by orders.ord_no , status.status with rollup "
            strSQL &= " having orders.ord_no is not null"

            paramList.Add(New SqlParameter("@from_dt", If(clsCommonFunctions.InvertDateMonth(strFromDate), "")))
            paramList.Add(New SqlParameter("@to_dt", If(clsCommonFunctions.InvertDateMonth(strtoDate), "")))
            Dim params() As SqlParameter = paramList.ToArray()

            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, params)

            Return ds
        Catch ex As Exception
            Dim theError As New fccException
            Dim strMessage As String = " Listing data for looking at service order history "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns ord_no and status for each order from the given workshops created in the date range.
    ''' It uses the same workshop placeholders and inclusive date window as serServiceHistory.
    ''' </summary>
    Public Function serServiceHistoryList(ByVal strWks_code As String, ByVal strFromDate As String, ByVal strtoDate As String) As DataSet
        Try
            Dim strSQL As String = ""
            Dim paramList As New List(Of SqlParameter)
            strWks_code = WorkshopInList(strWks_code, paramList)
            strSQL = " select ord_no,status from tbl_ser_order orders where wksp_code in (" & strWks_code & ") and convert(datetime,orders.trn_dt,102) between convert(datetime,@from_dt,102) and convert(datetime,@to_dt,102) + 1"
            paramList.Add(New SqlParameter("@from_dt", If(clsCommonFunctions.InvertDateMonth(strFromDate), "")))
            paramList.Add(New SqlParameter("@to_dt", If(clsCommonFunctions.InvertDateMonth(strtoDate), "")))
            Dim params() As SqlParameter = paramList.ToArray()
            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, params)
            ' ord_no is made the table's primary key so callers can look rows up by order number
            ' with Rows.Find. Setting the key fails if two rows share an order number or one of
            ' them is null.
            Dim ord_no(0) As DataColumn
            ord_no(0) = ds.Tables(0).Columns("ord_no")

            ds.Tables(0).PrimaryKey = ord_no

            Return ds
        Catch ex As Exception
            Dim theError As New fccException
            Dim strMessage As String = " Listing data for looking at service order history "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Uses the same statement, parameters and primary key as serServiceHistoryList.
    ''' </summary>
    Public Function serServiceHistoryList2008(ByVal strWks_code As String, ByVal strFromDate As String, ByVal strtoDate As String) As DataSet
        Try
            Dim strSQL As String = ""
            Dim paramList As New List(Of SqlParameter)
            strWks_code = WorkshopInList(strWks_code, paramList)
            strSQL = " select ord_no,status from tbl_ser_order orders where wksp_code in (" & strWks_code & ") and convert(datetime,orders.trn_dt,102) between convert(datetime,@from_dt,102) and convert(datetime,@to_dt,102) + 1"
            paramList.Add(New SqlParameter("@from_dt", If(clsCommonFunctions.InvertDateMonth(strFromDate), "")))
            paramList.Add(New SqlParameter("@to_dt", If(clsCommonFunctions.InvertDateMonth(strtoDate), "")))
            Dim params() As SqlParameter = paramList.ToArray()
            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, params)
            Dim ord_no(0) As DataColumn
            ord_no(0) = ds.Tables(0).Columns("ord_no")

            ds.Tables(0).PrimaryKey = ord_no

            Return ds
        Catch ex As Exception
            Dim theError As New fccException
            Dim strMessage As String = " Listing data for looking at service order history "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the number of warranty rows for the serial number. With no declared return type, the
    ''' Integer count comes back as an Object. A Nothing serial is sent as an empty string.
    ''' </summary>
    Public Function SerialNoCheck(ByVal strSerialNo As String)
        Try

            Dim strSQL As String
            strSQL = "select count(mobile_slno) from tbl_gen_warranty where mobile_slno=@mobile_slno"
            Dim param As New SqlParameter("@mobile_slno", If(strSerialNo, ""))
            Dim returnIemp_code As Integer = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
            Return returnIemp_code
        Catch ex As Exception

            Dim theError As New fccException
            Dim strMessage As String

            strMessage = " Checking if serial number exists or not "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs the same query, with the same handling, as SerialNoCheck.
    ''' </summary>
    Public Function SerialNoCheck2008(ByVal strSerialNo As String)
        Try

            Dim strSQL As String
            strSQL = "select count(mobile_slno) from tbl_gen_warranty where mobile_slno=@mobile_slno"
            Dim param As New SqlParameter("@mobile_slno", If(strSerialNo, ""))
            Dim returnIemp_code As Integer = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
            Return returnIemp_code
        Catch ex As Exception

            Dim theError As New fccException
            Dim strMessage As String

            strMessage = " Checking if serial number exists or not "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Counts orders for the serial number that also match a tbl_mst_location row by workshop and a
    ''' tbl_mst_user row by technician. Orders whose technician or workshop is missing or unmatched
    ''' are not counted, so the result can be lower than a plain order count.
    ''' </summary>
    Public Function RecordCheck(ByVal strSerialNo As String) As Integer
        Try

            Dim strSQL As String
            strSQL = "select count(*)  from tbl_mst_user US, tbl_mst_Location LOC, tbl_ser_Order OD where Loc.loc_code = OD.wksp_code And US.user_code = OD.tech_code and mobile_slno=@mobile_slno"
            Dim param As New SqlParameter("@mobile_slno", If(strSerialNo, ""))
            Dim returnIemp_code As Integer = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)
            Return returnIemp_code
        Catch ex As Exception

            Dim theError As New fccException
            Dim strMessage As String

            strMessage = " Checking if records exists or not "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try

    End Function

    Private Shared Function WorkshopInList(ByVal strCodes As String, ByVal params As List(Of SqlParameter)) As String
        Dim names As New List(Of String)
        ' Nothing becomes an empty string, which splits into one empty part, so the IN list is
        ' never empty: it holds @wksp_code0 bound to an empty string. Likewise, "a,,b" yields an
        ' empty middle code.
        For Each part As String In If(strCodes, "").Split(","c)
            Dim code As String = part.Trim()
            ' A part is unwrapped only when it has a quote at both ends, and doubled quotes inside
            ' it then become single, so 'O''B' yields O'B. A lone ' of length 1, or an unquoted
            ' code, is kept as written.
            If code.Length >= 2 AndAlso code.StartsWith("'") AndAlso code.EndsWith("'") Then
                code = code.Substring(1, code.Length - 2).Replace("''", "'")
            End If
            ' Names are numbered from names.Count, not params.Count, so they start at 0 whatever
            ' parameters are already in the list.
            Dim name As String = "@wksp_code" & names.Count.ToString()
            params.Add(New SqlParameter(name, code))
            names.Add(name)
        Next
        Return String.Join(",", names.ToArray())
    End Function
End Class
