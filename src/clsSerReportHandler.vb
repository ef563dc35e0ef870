Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Gathers service-department report data and lookup lists from SQL Server; the class has no
''' fields, so each public method stands alone. Every call reads the HTTP session value
''' "DBConnection", uses it as an appSettings key to get the connection string, and then runs either
''' a stored procedure with a positional SqlParameter array or a text query built here, through
''' SqlHelper. Results come back as a DataSet, an open SqlDataReader the caller must close, an
''' Integer row count, or a success value. Most methods log a failure through fccException with a
''' context message and rethrow it. Every method whose name ends in 2008 sends the same command and
''' parameters as its counterpart without that suffix.
''' </summary>
Public Class clsSerReportHandler

    ''' <summary>
    ''' Passes the location, the Date range as typed Date values and the location type straight to
    ''' spr_ser_WkspModelWise. Nothing is formatted here, so the procedure receives full date-time
    ''' values, including any time of day the caller left on them.
    ''' </summary>
    Public Function GetWkspModelWiseRep(ByVal strLoc As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date, ByVal locType As String) As DataSet

        Try
            ' VB array bounds are inclusive, so sqlparams(3) has four slots, indexes 0 to 3,
            ' matching the four assignments below; resizing the array and changing the assignments
            ' must go together.
            Dim sqlparams(3) As SqlParameter
            sqlparams(0) = New SqlParameter("@strLoc", strLoc)
            sqlparams(1) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlparams(2) = New SqlParameter("@strDateTo", dtDateTo)
            sqlparams(3) = New SqlParameter("@locType", locType)

            ' The session value is not the connection string itself but the appSettings key that
            ' names it. A missing session entry makes ToString throw a NullReferenceException,
            ' which the catch below logs and rethrows like any query failure.
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_WkspModelWise", sqlparams)
            Return ds

        Catch ex As Exception
            ' The failure is logged with this report's context text before the rethrow, so the
            ' caller still receives the exception after it has been recorded.
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Workshop Modelwise ")
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Lists bounce pairs: for one handset serial, an earlier order so1 handled by one of the given
    ''' technicians and a later order so2 opened 0 to 30 calendar days after it, with the later
    ''' order's date inside the requested range. Each qualifying pair is its own row. A serial with
    ''' orders A, B and C in one month therefore yields A-B, A-C and B-C, provided A and B both pass
    ''' the so1 filters.
    ''' </summary>
    Public Function GetBounceTechnicianReport(ByVal techCode As String, ByVal dateFrom As Date, ByVal dateTo As Date) As DataSet
        Try
            Dim comCls As New clsCommonFunctions
            Dim strsql As String
            Dim prams As New List(Of SqlParameter)
            strsql = " SELECT so1.mobile_slno, so1.ord_no AS so, so2.ord_no AS sts_so,so2.sympt_code1,   "
            ' Correlated subqueries fetch the later order's workshop name and the earlier order's
            ' technician name. A code with no master row gives NULL in that column instead of
            ' removing the row, but two master rows for one code would make the subquery, and so
            ' the whole query, fail.
            strsql += " (SELECT loc_name FROM tbl_mst_location WHERE loc_code = so2.wksp_code ) AS ws, "
            strsql += " (SELECT user_name FROM tbl_mst_user WHERE user_code = so1.tech_code ) AS tech, "
            strsql += " so1.wksp_rmk, DATEDIFF(DAY, so1.trn_dt, so2.trn_dt) AS days "
            ' This comma join of the order table with itself is a cross product until the WHERE
            ' conditions below match the two sides on serial number.
            strsql += " FROM tbl_ser_order AS so1, tbl_ser_order AS so2"
            strsql += " WHERE(so1.mobile_slno = so2.mobile_slno)"
            strsql += " AND so1.ord_no <> so2.ord_no"
            ' Only earlier orders with status 15 and an approval status other than 'A' and 'C'
            ' count. A NULL qlty_approved_status fails both <> tests, so orders without an
            ' approval status are excluded too.
            strsql += " AND so1.status = 15"
            ' BuildCodeInList receives techCode, a parameter-name stem and the prams list. Its
            ' returned text becomes the IN list, and prams is what is later sent with the query,
            ' so the text and the list must stay together.
            strsql += " AND so1.tech_code in (" & clsShowroomReportHandler.BuildCodeInList(techCode, "@tech_code", prams) & ")"
            strsql += " AND (so1.qlty_approved_status <> 'A' and so1.qlty_approved_status <> 'C')"
            ' DATEDIFF with DAY counts midnight crossings, not elapsed 24-hour spans. An order at
            ' 23:00 and the next at 01:00 the following day differ by 1, while day 1 00:30 to day
            ' 2 23:30 is also 1 although 47 hours apart. The so1.trn_dt < so2.trn_dt test below
            ' removes same-instant and reversed pairs.
            strsql += " AND DATEDIFF(DAY, so1.trn_dt, so2.trn_dt) BETWEEN 0 AND 30"
            strsql += " AND so1.trn_dt < so2.trn_dt"
            ' The dates are placed in the text as quoted strings from InvertDateMonth, so SQL
            ' Server parses them under the connection's date settings. The upper bound is the day
            ' after dateTo, and BETWEEN is inclusive. With dateTo on day 10, an order at day 10
            ' 23:59 is kept, and so is one stamped exactly at midnight starting day 11.
            strsql += " AND so2.trn_dt BETWEEN '" & clsCommonFunctions.InvertDateMonth(dateFrom) & "' AND DATEADD(DAY, 1, '" & clsCommonFunctions.InvertDateMonth(dateTo) & "') "

            ' prams holds only what BuildCodeInList put into it, because both dates are already
            ' written into the text.
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, prams.ToArray())
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Bounce technician Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends the same query with the same inputs as GetBounceTechnicianReport, so the pair rule,
    ''' the NULL approval exclusion and the inclusive next-day upper bound described there hold here
    ''' as well.
    ''' </summary>
    Public Function GetBounceTechnicianReport2008(ByVal techCode As String, ByVal dateFrom As Date, ByVal dateTo As Date) As DataSet
        Try
            Dim comCls As New clsCommonFunctions
            Dim strsql As String
            Dim prams As New List(Of SqlParameter)
            strsql = " SELECT so1.mobile_slno, so1.ord_no AS so, so2.ord_no AS sts_so,so2.sympt_code1,   "
            strsql += " (SELECT loc_name FROM tbl_mst_location WHERE loc_code = so2.wksp_code ) AS ws, "
            strsql += " (SELECT user_name FROM tbl_mst_user WHERE user_code = so1.tech_code ) AS tech, "
            strsql += " so1.wksp_rmk, DATEDIFF(DAY, so1.trn_dt, so2.trn_dt) AS days "
            strsql += " FROM tbl_ser_order AS so1, tbl_ser_order AS so2"
            strsql += " WHERE(so1.mobile_slno = so2.mobile_slno)"
            strsql += " AND so1.ord_no <> so2.ord_no"
            strsql += " AND so1.status = 15"
            strsql += " AND so1.tech_code in (" & clsShowroomReportHandler.BuildCodeInList(techCode, "@tech_code", prams) & ")"
            strsql += " AND (so1.qlty_approved_status <> 'A' and so1.qlty_approved_status <> 'C')"
            strsql += " AND DATEDIFF(DAY, so1.trn_dt, so2.trn_dt) BETWEEN 0 AND 30"
            strsql += " AND so1.trn_dt < so2.trn_dt"
            strsql += " AND so2.trn_dt BETWEEN '" & clsCommonFunctions.InvertDateMonth(dateFrom) & "' AND DATEADD(DAY, 1, '" & clsCommonFunctions.InvertDateMonth(dateTo) & "') "

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, prams.ToArray())
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Bounce technician Report ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' A narrower bounce listing: each later order so2 in the range is paired only with the most
    ''' recent qualifying earlier order on the same serial. The day window comes from the caller,
    ''' and later orders with status 18 that carry an ord_no_new are left out. All inputs are
    ''' strings; the dates go through InvertDateMonth and are parsed on the server with style 102.
    ''' </summary>
    Public Function GetBounceTechnicianReportNew(ByVal techCode As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal bounceDays As String) As DataSet
        Try
            Dim comCls As New clsCommonFunctions
            Dim strsql As String
            Dim prams As New List(Of SqlParameter)
            ' The columns put both orders' problem text, four symptom codes, workshop remarks and
            ' approval status side by side, under so1_/so2_ or 1/2 suffixed aliases.
            strsql = " SELECT so1.mobile_slno slno, so1.ord_no AS so1, so1.rpt_problem problem1, so1.sympt_code1 so1_symt_code1, "
            strsql += " so1.sympt_code2 so1_symt_code2, so1.sympt_code3 so1_symt_code3, so1.sympt_code4 so1_symt_code4, "
            strsql += " so1.wksp_rmk wksp_rmk1, so1.qlty_approved_status so1_app_status,so2.remarks so2_remarks, so2.ord_no AS sts_so, "
            strsql += " so2.rpt_problem problem2, so2.sympt_code1 so2_symt_code1, so2.sympt_code2 so2_symt_code2, "
            strsql += " so2.sympt_code3 so2_symt_code3, so2.sympt_code4 so2_symt_code4, so2.sympt_code1 so2_symt_code1, "
            strsql += " so2.wksp_rmk  wksp_rmk2, so2.qlty_approved_status so2_app_status, so2.model_code, "
            strsql += " (SELECT loc_name FROM tbl_mst_location WHERE loc_code = so1.wksp_code ) AS bounceWs, "
            strsql += " (SELECT user_name FROM tbl_mst_user WHERE user_code = so1.tech_code ) AS bounceTech, "
            ' so1.trn_dt and so2.trn_dt are returned without aliases and share the source name
            ' trn_dt, so the filled table holds them in select order, so1's value first.
            strsql += " DATEDIFF(DAY, so1.trn_dt, so2.trn_dt) AS days ,so1.trn_dt,so2.trn_dt "

            strsql += " FROM    tbl_ser_order AS so2 ,"
            ' The derived table so1so2 returns each order that has at least one earlier order on
            ' the same serial with status 15 and an approval status outside 'A'/'C', together with
            ' the latest such earlier trn_dt. It has no technician filter. If that latest earlier
            ' order belongs to a technician not in techCode, the outer technician test drops the
            ' pair instead of moving back to an older order.
            strsql += vbTab & "(SELECT order2.ord_no      as sts_so,"
            strsql += vbTab & vbTab & "max(order1.trn_dt) as so1_dt"
            strsql += vbTab & "   FROM tbl_ser_order AS order1,"
            strsql += vbTab & vbTab & "tbl_ser_order AS order2"
            strsql += "        WHERE(order1.mobile_slno = order2.mobile_slno)"
            strsql += vbTab & "    AND order1.status = 15"
            strsql += vbTab & "    AND (order1.qlty_approved_status <> 'A' and order1.qlty_approved_status <> 'C') "
            strsql += "    AND order1.trn_dt < order2.trn_dt  " & vbTab & vbTab & "    "
            strsql += "   group by order2.ord_no    " & vbTab & vbTab & vbTab & " "
            ' so1 enters again here as a plain table and is tied to the derived latest date by the
            ' so1.trn_dt = so1so2.so1_dt condition further down.
            strsql += vbTab & " ) so1so2 ,tbl_ser_order AS so1  "
            ' Joining on sts_so keeps only later orders that have a qualifying predecessor; the
            ' first order on a serial never appears as so2.
            strsql += " WHERE (so2.ord_no = so1so2.sts_so)"
            strsql += " AND   (so1.mobile_slno = so2.mobile_slno) "
            strsql += " AND   so1.ord_no <> so2.ord_no  "
            strsql += " AND   so1.status = 15  "
            ' A later order is excluded only when it has status 18 and ord_no_new is set; a
            ' status-18 order whose ord_no_new is NULL stays in.
            strsql += " AND   not (so2.status = 18 and so2.ord_no_new is not null) "
            strsql += " AND   so1.tech_code in (" & clsShowroomReportHandler.BuildCodeInList(techCode, "@tech_code", prams) & ") "
            strsql += " AND   (so1.qlty_approved_status <> 'A' and so1.qlty_approved_status <> 'C') "
            ' @bounceDays is sent as a string and converted to a number by SQL Server for the
            ' comparison. With "30", a later order 30 days on is kept and one 31 days on is not. A
            ' Nothing argument is sent as "", which converts to 0 and leaves only same-day pairs;
            ' non-numeric text makes the query fail.
            strsql += " AND   DATEDIFF(DAY, so1.trn_dt, so2.trn_dt) BETWEEN 0 AND @bounceDays"
            ' Both bounds are converted with style 102, the ANSI yyyy.mm.dd form. The upper bound
            ' is one day past dateTo and inclusive, as in the older bounce queries.
            strsql += " AND   convert(datetime,so2.trn_dt,102) BETWEEN convert(datetime,@dateFrom,102) AND DATEADD(DAY, 1,convert(datetime, @dateTo,102))"
            ' Picks the earlier order whose date equals the latest qualifying date. Two earlier
            ' orders with exactly the same trn_dt both match and give two rows for one later
            ' order.
            strsql += " AND   so1.trn_dt = so1so2.so1_dt "
            ' Rows come out grouped by serial and, within each serial, oldest earlier order first.
            strsql += " order by so1.mobile_slno , so1.trn_dt asc "

            ' Three slots, indexes 0 to 2, are appended after the technician parameters that
            ' BuildCodeInList put into prams, so one list carries everything. If(x, "") replaces a
            ' Nothing value with an empty string, so each parameter is still sent with a value.
            Dim sqlparams(2) As SqlParameter
            sqlparams(0) = New SqlParameter("@bounceDays", If(bounceDays, ""))
            sqlparams(1) = New SqlParameter("@dateFrom", If(clsCommonFunctions.InvertDateMonth(dateFrom), ""))
            sqlparams(2) = New SqlParameter("@dateTo", If(clsCommonFunctions.InvertDateMonth(dateTo), ""))
            prams.AddRange(sqlparams)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, prams.ToArray())
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Bounce technician Report ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the reader from spr_ser_Maintenance while it is still open; the caller owns it and
    ''' must close it after reading. Errors raised while the caller reads rows happen outside this
    ''' Try and are not logged here.
    ''' </summary>
    Public Function GetMaintenanceDetails(ByVal strLoc As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As SqlDataReader
        Try
            Dim sqlparams(2) As SqlParameter
            sqlparams(0) = New SqlParameter("@strLoc", strLoc)
            sqlparams(1) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlparams(2) = New SqlParameter("@strDateTo", dtDateTo)

            Dim dr As SqlDataReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_Maintenance", sqlparams)
            Return dr

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Maintenance report ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The dates reach spr_ser_void_wty as the caller's strings, unconverted, so their form must be
    ''' one the procedure accepts. The array order differs from the argument order, which does not
    ''' matter because stored-procedure parameters are bound by name.
    ''' </summary>
    Public Function serviceVoidWarranty(ByVal strFset As String, ByVal strVoid As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal mob_slno As String) As DataSet
        Try
            Dim sqlparams(4) As SqlParameter
            sqlparams(0) = New SqlParameter("@mobile_slno", mob_slno)
            sqlparams(1) = New SqlParameter("@fromDate", dateFrom)
            sqlparams(2) = New SqlParameter("@toDate", dateTo)
            sqlparams(3) = New SqlParameter("@fset", strFset)
            sqlparams(4) = New SqlParameter("@wty", strVoid)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_void_wty", sqlparams)
            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Maintenance report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends the same procedure call with the same five parameters as serviceVoidWarranty.
    ''' </summary>
    Public Function serviceVoidWarranty2008(ByVal strFset As String, ByVal strVoid As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal mob_slno As String) As DataSet
        Try

            Dim sqlparams(4) As SqlParameter
            sqlparams(0) = New SqlParameter("@mobile_slno", mob_slno)
            sqlparams(1) = New SqlParameter("@fromDate", dateFrom)
            sqlparams(2) = New SqlParameter("@toDate", dateTo)
            sqlparams(3) = New SqlParameter("@fset", strFset)
            sqlparams(4) = New SqlParameter("@wty", strVoid)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_void_wty", sqlparams)
            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Maintenance report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists active users whose user_type is U006 or U051, optionally narrowed to one user code and
    ''' one location. An empty or Nothing argument skips its filter, because VB's = treats Nothing
    ''' as equal to "". With both arguments empty, every matching user is returned through an open
    ''' reader the caller must close.
    ''' </summary>
    Public Function GetTech(Optional ByVal strTechCode As String = "", Optional ByVal strWkspLoc As String = "") As SqlDataReader
        Try
            Dim strSql As String = "SELECT user_code,user_name FROM tbl_mst_user where user_type in ('U006','U051') and active='Y' "
            Dim sqlParams As New List(Of SqlParameter)
            If Not strTechCode = "" Then
                ' Each filter appends its condition and its parameter in the same step, so the SQL
                ' text and the parameter list cannot get out of step.
                strSql = strSql & " and user_code=@user_code"
                sqlParams.Add(New SqlParameter("@user_code", strTechCode))
            End If
            If Not strWkspLoc = "" Then
                strSql = strSql & " and loc_code=@loc_code"
                sqlParams.Add(New SqlParameter("@loc_code", strWkspLoc))
            End If
            Dim dr As SqlDataReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, sqlParams.ToArray())
            Return dr


        Catch ex As Exception
            Dim objLogHandler As New fccException
            Dim strMessage As String = " :- Listing Technician "
            objLogHandler.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Like GetTech, but it inner-joins the user's location, so users whose loc_code has no row in
    ''' tbl_mst_location never appear. By default only locations with loc_type W are kept; passing
    ''' "" removes that filter. loc_code is qualified with usr. because both joined tables have that
    ''' column.
    ''' </summary>
    Public Function GetTech4Bounce(Optional ByVal strTechCode As String = "", Optional ByVal strWkspLoc As String = "", Optional ByVal locType As String = "W") As SqlDataReader
        Try
            Dim strSql As String = "SELECT user_code,user_name FROM tbl_mst_user usr inner join tbl_mst_location location on (location.loc_code = usr.loc_code) where user_type in ('U006','U051') and usr.active='Y' "
            Dim sqlParams As New List(Of SqlParameter)
            If Not strTechCode = "" Then
                strSql = strSql & " and user_code=@user_code"
                sqlParams.Add(New SqlParameter("@user_code", strTechCode))
            End If
            If Not strWkspLoc = "" Then
                strSql = strSql & " and usr.loc_code=@loc_code"
                sqlParams.Add(New SqlParameter("@loc_code", strWkspLoc))
            End If
            If Not locType = "" Then
                strSql = strSql & " and location.loc_type=@loc_type"
                sqlParams.Add(New SqlParameter("@loc_type", locType))
            End If
            Dim dr As SqlDataReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, sqlParams.ToArray())
            Return dr
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            Dim strMessage As String = " :- Listing Technician "
            objLogHandler.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Hands the technician code and the typed Date range unchanged to spr_ser_TechModelwise and
    ''' returns all of its result sets in one DataSet.
    ''' </summary>
    Public Function GetTechModelwiseRep(ByVal strtech As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As DataSet

        Try
            Dim sqlparams(2) As SqlParameter
            sqlparams(0) = New SqlParameter("@strtech", strtech)
            sqlparams(1) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlparams(2) = New SqlParameter("@strDateTo", dtDateTo)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_TechModelwise", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Technician Modelwise ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Makes the same spr_ser_TechModelwise call with the same three inputs as GetTechModelwiseRep.
    ''' </summary>
    Public Function GetTechModelwiseRep2008(ByVal strtech As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As DataSet

        Try
            Dim sqlparams(2) As SqlParameter
            sqlparams(0) = New SqlParameter("@strtech", strtech)
            sqlparams(1) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlparams(2) = New SqlParameter("@strDateTo", dtDateTo)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_TechModelwise", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Technician Modelwise ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes the same three inputs as the technician model-wise report but sends them to
    ''' spr_ser_Technician.
    ''' </summary>
    Public Function GetTechnicianRep(ByVal strtech As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As DataSet

        Try
            Dim sqlparams(2) As SqlParameter
            sqlparams(0) = New SqlParameter("@strtech", strtech)
            sqlparams(1) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlparams(2) = New SqlParameter("@strDateTo", dtDateTo)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_Technician", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Technician Report ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Makes the same spr_ser_Technician call as GetTechnicianRep.
    ''' </summary>
    Public Function GetTechnicianRep2008(ByVal strtech As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As DataSet

        Try
            Dim sqlparams(2) As SqlParameter
            sqlparams(0) = New SqlParameter("@strtech", strtech)
            sqlparams(1) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlparams(2) = New SqlParameter("@strDateTo", dtDateTo)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_Technician", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Technician Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unlike the Date-typed reports above, the range is sent as yyyy-MM-dd text, which drops any
    ''' time of day: a dtDateTo of day 10 at 18:00 arrives as day 10 alone. The showroom and
    ''' workshop codes are passed through as given.
    ''' </summary>
    Public Function GetPendingOrderRep(ByVal strshwLoc As String, ByVal strwkspLoc As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As DataSet
        Try
            Dim sqlparams(3) As SqlParameter
            sqlparams(0) = New SqlParameter("@shwLoc", strshwLoc)
            sqlparams(1) = New SqlParameter("@wkspLoc", strwkspLoc)
            sqlparams(2) = New SqlParameter("@strDateFrom", dtDateFrom.ToString("yyyy-MM-dd"))
            sqlparams(3) = New SqlParameter("@strDateTo", dtDateTo.ToString("yyyy-MM-dd"))

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_PendingOrder_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Pending Order Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends the same spr_ser_PendingOrder_report call, with dates formatted the same way, as
    ''' GetPendingOrderRep.
    ''' </summary>
    Public Function GetPendingOrderRep2008(ByVal strshwLoc As String, ByVal strwkspLoc As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As DataSet
        Try
            Dim sqlparams(3) As SqlParameter
            sqlparams(0) = New SqlParameter("@shwLoc", strshwLoc)
            sqlparams(1) = New SqlParameter("@wkspLoc", strwkspLoc)
            sqlparams(2) = New SqlParameter("@strDateFrom", dtDateFrom.ToString("yyyy-MM-dd"))
            sqlparams(3) = New SqlParameter("@strDateTo", dtDateTo.ToString("yyyy-MM-dd"))

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_PendingOrder_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Pending Order Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' A two-parameter call to spr_ser_PendingPhone_report; GetPendingPhoneRepNew sends the same
    ''' pair to a different procedure.
    ''' </summary>
    Public Function GetPendingPhoneRep(ByVal strLoc As String, ByVal strTech As String) As DataSet

        Try
            Dim sqlparams(1) As SqlParameter
            sqlparams(0) = New SqlParameter("@strLoc", strLoc)
            sqlparams(1) = New SqlParameter("@strTech", strTech)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_PendingPhone_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Pending Phone Report ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Takes the same location and technician inputs as GetPendingPhoneRep but calls
    ''' spr_ser_PendingPhone_report_new.
    ''' </summary>
    Public Function GetPendingPhoneRepNew(ByVal strLoc As String, ByVal strTech As String) As DataSet

        Try
            Dim sqlparams(1) As SqlParameter
            sqlparams(0) = New SqlParameter("@strLoc", strLoc)
            sqlparams(1) = New SqlParameter("@strTech", strTech)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_PendingPhone_report_new", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Pending Phone Report ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Lists purchase-order lines not yet fully received. balqty is ordered minus received, with
    ''' NULL counted as 0: ordered 10 and received 4 give 6, and ordered 10 with received NULL gives
    ''' 10. A line with 10 received against 10 ordered fails the &lt; test and is left out.
    ''' </summary>
    Public Function GetPendingSparesOrdRep(ByVal strSearch As String) As DataSet
        Try
            Dim strSql As String = "SELECT pu.pur_ord_no,pu.pur_ord_dt,pu.model_code,pu.stk_code,s.stk_desc,pu.pur_ord_qty,pu.total_rec_qty,(isnull(pu.pur_ord_qty,0) - isnull(pu.total_rec_qty,0)) as balqty FROM tbl_ser_pur_ord as pu,tbl_mst_stock as s where (pu.stk_code=s.stk_code) and (isnull(pu.total_rec_qty,0) < isnull(pu.pur_ord_qty,0)) "
            ' strSearch is appended directly after the last condition, so it must be empty or
            ' start with a space and a connective, as in " and pu.model_code='M1'". A Nothing
            ' value fails on .Equals with a NullReferenceException before any query runs.
            If Not strSearch.Equals("") Then
                strSql = strSql & strSearch
            End If

            ' No parameters are sent, because every condition, including the caller's fragment, is
            ' already in the text.
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Pending Spares Order Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the same query with the same strSearch rules as GetPendingSparesOrdRep.
    ''' </summary>
    Public Function GetPendingSparesOrdRep2008(ByVal strSearch As String) As DataSet
        Try
            Dim strSql As String = "SELECT pu.pur_ord_no,pu.pur_ord_dt,pu.model_code,pu.stk_code,s.stk_desc,pu.pur_ord_qty,pu.total_rec_qty,(isnull(pu.pur_ord_qty,0) - isnull(pu.total_rec_qty,0)) as balqty FROM tbl_ser_pur_ord as pu,tbl_mst_stock as s where (pu.stk_code=s.stk_code) and (isnull(pu.total_rec_qty,0) < isnull(pu.pur_ord_qty,0)) "
            If Not strSearch.Equals("") Then
                strSql = strSql & strSearch
            End If

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Pending Spares Order Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' An existence check by count: it returns how many tbl_mst_stock rows have this stk_code, and
    ''' 0 means none. A Nothing code is sent as "" and so counts rows whose code is empty.
    ''' </summary>
    Public Function listStockNumber(ByVal strpartcode As String) As Integer
        Try
            Dim strSql As String = "SELECT COUNT(stk_code) FROM tbl_mst_stock WHERE stk_code = @stk_code"

            Dim cnt As Integer
            ' ExecuteScalar returns an Object; assigning it to an Integer relies on VB's implicit
            ' conversion of the COUNT result.
            cnt = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@stk_code", If(strpartcode, "")))

            Return cnt
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Checking Stock number exist or not ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts purchase orders with this exact number in the same way; any result above 0 means the
    ''' number exists.
    ''' </summary>
    Public Function listPurNumber(ByVal strpurord As String) As Integer
        Try
            Dim strSql As String = "SELECT COUNT(pur_ord_no) FROM tbl_ser_pur_ord WHERE pur_ord_no = @pur_ord_no"

            Dim cnt As Integer
            cnt = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@pur_ord_no", If(strpurord, "")))

            Return cnt
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Checking Purchase number exist or not ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over the codes and names of active drivers, with no ORDER BY; the
    ''' caller must close it.
    ''' </summary>
    Public Function GetDriver() As SqlDataReader
        Try
            Dim strSql As String = "SELECT drv_code, drv_name" _
               & " FROM tbl_mst_driver where active='Y'"
            Dim dr As SqlDataReader
            dr = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return dr
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listng Driver ")
            Throw ex
        End Try
    End Function

    '*** Get Dispatch Report Of Phones *******
    Public Function GetDispatchRep(ByVal strdriver As String, ByVal strLoc As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As DataSet
        ' The four inputs go to spr_ser_dispatch_report, and the Date values are passed as typed
        ' dates with their time part included.
        Try
            Dim sqlparams(3) As SqlParameter
            sqlparams(0) = New SqlParameter("@driver", strdriver)
            sqlparams(1) = New SqlParameter("@strLoc", strLoc)
            sqlparams(2) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlparams(3) = New SqlParameter("@strDateTo", dtDateTo)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_dispatch_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listng Dispatch Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Makes the same spr_ser_dispatch_report call as GetDispatchRep.
    ''' </summary>
    Public Function GetDispatchRep2008(ByVal strdriver As String, ByVal strLoc As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As DataSet
        Try
            Dim sqlparams(3) As SqlParameter
            sqlparams(0) = New SqlParameter("@driver", strdriver)
            sqlparams(1) = New SqlParameter("@strLoc", strLoc)
            sqlparams(2) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlparams(3) = New SqlParameter("@strDateTo", dtDateTo)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_dispatch_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listng Dispatch Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unlike the text queries in this class, strSearch travels here as one parameter value to
    ''' spr_ser_SwapHistory and is not added to any SQL text on this side.
    ''' </summary>
    Public Function GetSwapHistoryRep(ByVal strSearch As String) As DataSet
        Try
            Dim sqlParams(0) As SqlParameter
            sqlParams(0) = New SqlParameter("@strSearch", strSearch)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_SwapHistory", sqlParams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listng Swap History ")
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Makes the same spr_ser_SwapHistory call with the same single parameter as GetSwapHistoryRep.
    ''' </summary>
    Public Function GetSwapHistoryRep2008(ByVal strSearch As String) As DataSet
        Try
            Dim sqlParams(0) As SqlParameter
            sqlParams(0) = New SqlParameter("@strSearch", strSearch)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_SwapHistory", sqlParams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listng Swap History ")
            Throw ex
        End Try
    End Function
    Public Function GetSwapHistoryRep2008withNetEstimate(ByVal strSearch As String) As DataSet
        Try
            Dim sqlParams(0) As SqlParameter
            sqlParams(0) = New SqlParameter("@strSearch", strSearch)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_SwapHistoryWithNetEstimate", sqlParams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listng Swap History ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends exactly what GetSwapHistoryRep2008withNetEstimate sends, to the same procedure. No
    ''' date condition is added here, so any restriction to the current day is not made by this
    ''' method.
    ''' </summary>
    Public Function GetSwapHistoryRepwithNetEstimateToDayOnly(ByVal strSearch As String) As DataSet
        Try
            Dim sqlParams(0) As SqlParameter
            sqlParams(0) = New SqlParameter("@strSearch", strSearch)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_SwapHistoryWithNetEstimate", sqlParams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listng Swap History ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts service orders with this order number. ord_no is compared for equality, so a partial
    ''' number gives 0.
    ''' </summary>
    Public Function listSerOrdNumber(ByVal strserord As String) As Integer
        Try
            Dim strSql As String = "SELECT COUNT(ord_no) FROM tbl_ser_order WHERE ord_no = @ord_no"

            Dim cnt As Integer
            cnt = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@ord_no", If(strserord, "")))

            Return cnt
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Checking Service order exist or not ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts service orders for this handset serial, so the result is the number of orders on it:
    ''' a handset serviced twice gives 2, not 1.
    ''' </summary>
    Public Function listCustNumber(ByVal strcustno As String) As Integer
        Try
            Dim strSql As String = "SELECT COUNT(mobile_slno) FROM tbl_ser_order WHERE mobile_slno = @mobile_slno"

            Dim cnt As Integer
            cnt = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@mobile_slno", If(strcustno, "")))

            Return cnt
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Checking Customer mobile serial number exist or not ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts rows in tbl_ser_swap_rec for this serial; 0 means the serial has no swap record.
    ''' </summary>
    Public Function listSwapNumber(ByVal strswapno As String) As Integer
        Try
            Dim strSql As String = "SELECT COUNT(mobile_slno) FROM tbl_ser_swap_rec WHERE mobile_slno = @mobile_slno"

            Dim cnt As Integer
            cnt = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@mobile_slno", If(strswapno, "")))

            Return cnt
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Checking Swap mobile serial number exist or not ")
            Throw ex
        End Try
    End Function

    'New Report in Stock of Branch
    Public Function ListTotalSpares(Optional ByVal sPartCode As String = "", _
                                    Optional ByVal model_code As String = "") As Data.DataSet
        ' Lists stock on hand, one row per stock-on-hand record joined to its part and location.
        ' Only parts in category 02, locations of type W or G, and rows whose mobile_type is not
        ' AD are included. There is no quantity test, so zero quantities appear too. Both filters
        ' are optional and are skipped when their argument is empty or Nothing.
        Try
            Dim strSql As String
            Dim sqlParams As New List(Of SqlParameter)
            strSql = "SELECT STK.stk_code, STK.stk_desc, STK.model_code, SOH.mobile_type, SOH.loc_code, LOC.loc_name,SOH.qty,STK.sel_price "
            strSql &= " FROM tbl_mst_stock STK, tbl_gen_stock_on_hand SOH,tbl_mst_location LOC "
            ' A NULL mobile_type fails the <> 'AD' test, so such stock rows are dropped along with
            ' the AD ones.
            strSql &= " WHERE SOH.stk_code=STK.stk_code AND LOC.loc_code=SOH.loc_code and SOH.mobile_type <> 'AD' AND STK.cat_code='02'"
            strSql &= " and LOC.loc_type in ('W','G')  "
            If sPartCode <> "" Then
                strSql &= " AND STK.stk_code=@stk_code"
                sqlParams.Add(New SqlParameter("@stk_code", sPartCode))
            End If
            If model_code <> "" Then
                strSql &= " AND STK.model_code=@model_code"
                sqlParams.Add(New SqlParameter("@model_code", model_code))
            End If
            Dim resultDS As Data.DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, sqlParams.ToArray())
            Return resultDS
        Catch ex As Exception
            Dim objLogHandler As New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Part Code ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' A version of ListTotalSpares restricted to positive quantities and to part/location pairs
    ''' that have rows in tbl_str_snapshot. The quantity returned is still the current SOH.qty, not
    ''' a value taken from the snapshot.
    ''' </summary>
    Public Function ListTotalSparesAudit(Optional ByVal sPartCode As String = "", _
                                    Optional ByVal model_code As String = "", _
                                    Optional ByVal dt As String = "") As Data.DataSet
        Try
            Dim strSql As String
            Dim sqlParams As New List(Of SqlParameter)
            strSql = "SELECT STK.stk_code, STK.stk_desc, STK.model_code, SOH.mobile_type, SOH.loc_code, LOC.loc_name,SOH.qty,STK.sel_price "
            strSql &= " FROM tbl_mst_stock STK, tbl_gen_stock_on_hand SOH,tbl_mst_location LOC,tbl_str_snapshot "
            ' The snapshot join matches on part and location only. Without a dt filter, each
            ' matching snapshot row repeats the stock row: three snapshots of one part at one
            ' location give three identical rows.
            strSql &= " WHERE SOH.stk_code=STK.stk_code AND LOC.loc_code=SOH.loc_code and SOH.mobile_type <> 'AD' AND STK.cat_code='02' and tbl_str_snapshot.stk_code=STK.stk_code  and LOC.loc_code=tbl_str_snapshot.loc_code "
            strSql &= " and LOC.loc_type in ('W','G') and SOH.qty>0 "
            If sPartCode <> "" Then
                strSql &= " AND STK.stk_code=@stk_code"
                sqlParams.Add(New SqlParameter("@stk_code", sPartCode))
            End If
            If model_code <> "" Then
                strSql &= " AND STK.model_code=@model_code"
                sqlParams.Add(New SqlParameter("@model_code", model_code))
            End If
            If dt <> "" Then
                ' Style 103 renders created_dt as dd/mm/yyyy, and the comparison is between
                ' strings, so dt must have exactly that form with two-digit day and month. A day
                ' written without its leading zero never matches.
                strSql &= " AND Convert(varchar, tbl_str_snapshot.created_dt, 103)=@dt"
                sqlParams.Add(New SqlParameter("@dt", dt))
            End If
            Dim resultDS As Data.DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, sqlParams.ToArray())
            Return resultDS
        Catch ex As Exception
            Dim objLogHandler As New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Part Code ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' A per-location form of ListTotalSpares with fewer columns and the location code as its
    ''' first, required argument. An empty or Nothing loc_code still removes the location filter and
    ''' returns every W and G location.
    ''' </summary>
    Public Function ListTotalSpares2(ByVal loc_code As String, Optional ByVal sPartCode As String = "", _
                                    Optional ByVal model_code As String = "") As Data.DataSet
        Try
            Dim strSql As String
            Dim sqlParams As New List(Of SqlParameter)
            strSql = "SELECT STK.stk_code, STK.stk_desc,STK.sel_price, STK.model_code, LOC.loc_name,SOH.qty  qty "
            strSql &= " FROM tbl_mst_stock STK, tbl_gen_stock_on_hand SOH,tbl_mst_location LOC "
            strSql &= " WHERE SOH.stk_code=STK.stk_code AND LOC.loc_code=SOH.loc_code and SOH.mobile_type <> 'AD' AND STK.cat_code='02'"
            strSql &= " and LOC.loc_type in ('W','G') "

            If sPartCode <> "" Then
                strSql &= " AND STK.stk_code=@stk_code"
                sqlParams.Add(New SqlParameter("@stk_code", sPartCode))
            End If
            If model_code <> "" Then
                strSql &= " AND model_code=@model_code"
                sqlParams.Add(New SqlParameter("@model_code", model_code))
            End If
            If loc_code <> "" Then
                strSql &= " And LOC.loc_code=@loc_code"
                sqlParams.Add(New SqlParameter("@loc_code", loc_code))
            End If
            Dim resultDS As Data.DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, sqlParams.ToArray())
            Return resultDS
        Catch ex As Exception
            Dim objLogHandler As New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Part Code ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Combines ListTotalSpares2's location filter with ListTotalSparesAudit's snapshot join,
    ''' positive-quantity rule and dd/mm/yyyy dt match. Rows repeat in the same way when several
    ''' snapshot rows exist for one part and location and no dt is given.
    ''' </summary>
    Public Function ListTotalSpares2Audit(ByVal loc_code As String, Optional ByVal sPartCode As String = "", _
                                    Optional ByVal model_code As String = "", _
                                    Optional ByVal dt As String = "") As Data.DataSet
        Try
            Dim strSql As String
            Dim sqlParams As New List(Of SqlParameter)
            strSql = "SELECT STK.stk_code, STK.stk_desc,STK.sel_price, STK.model_code, LOC.loc_name,SOH.qty  qty "
            strSql &= " FROM tbl_mst_stock STK, tbl_gen_stock_on_hand SOH,tbl_mst_location LOC,tbl_str_snapshot "
            strSql &= " WHERE SOH.stk_code=STK.stk_code AND LOC.loc_code=SOH.loc_code and SOH.mobile_type <> 'AD' AND STK.cat_code='02' and tbl_str_snapshot.stk_code=STK.stk_code and LOC.loc_code=tbl_str_snapshot.loc_code "
            strSql &= " and LOC.loc_type in ('W','G') and SOH.qty>0 "
            If sPartCode <> "" Then
                strSql &= " AND STK.stk_code=@stk_code"
                sqlParams.Add(New SqlParameter("@stk_code", sPartCode))
            End If
            If model_code <> "" Then
                strSql &= " AND model_code=@model_code"
                sqlParams.Add(New SqlParameter("@model_code", model_code))
            End If
            If loc_code <> "" Then
                strSql &= " And LOC.loc_code=@loc_code"
                sqlParams.Add(New SqlParameter("@loc_code", loc_code))
            End If
            If dt <> "" Then
                strSql &= " AND Convert(varchar, tbl_str_snapshot.created_dt, 103)=@dt"
                sqlParams.Add(New SqlParameter("@dt", dt))
            End If
            Dim resultDS As Data.DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, sqlParams.ToArray())
            Return resultDS
        Catch ex As Exception
            Dim objLogHandler As New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Part Code ")
            Throw ex
        End Try
    End Function

    ''Technican Spareconsumed into specific WorkshopCode
    Public Function GetTechSparesRep(ByVal strLoc As String, ByVal strTech As String) As DataSet

        ' The location and technician codes go to spr_ser_tech_spares exactly as given.
        Try
            Dim sqlparams(1) As SqlParameter
            sqlparams(0) = New SqlParameter("@strLoc", strLoc)
            sqlparams(1) = New SqlParameter("@strTech", strTech)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_tech_spares", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Pending Phone Report ")
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Makes the same spr_ser_tech_spares call as GetTechSparesRep.
    ''' </summary>
    Public Function GetTechSparesRep2008(ByVal strLoc As String, ByVal strTech As String) As DataSet

        Try
            Dim sqlparams(1) As SqlParameter
            sqlparams(0) = New SqlParameter("@strLoc", strLoc)
            sqlparams(1) = New SqlParameter("@strTech", strTech)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_tech_spares", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Pending Phone Report ")
            Throw ex
        End Try

    End Function

    Public Function GetDelayRep(ByVal strLoc As String, ByVal strTech As String) As DataSet

        Try
            Dim sqlparams(1) As SqlParameter
            sqlparams(0) = New SqlParameter("@locCode", strLoc)
            sqlparams(1) = New SqlParameter("@tecCode", strTech)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_delay_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Pending Phone Report ")
            Throw ex
        End Try

    End Function

    Public Function GetWaitingRep(ByVal strLoc As String, ByVal strTech As String) As DataSet

        Try
            Dim sqlparams(1) As SqlParameter
            sqlparams(0) = New SqlParameter("@locCode", strLoc)
            sqlparams(1) = New SqlParameter("@tecCode", strTech)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_waiting_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Waiting Phone Report ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Makes the same spr_ser_waiting_report call as GetWaitingRep.
    ''' </summary>
    Public Function GetWaitingRep2008(ByVal strLoc As String, ByVal strTech As String) As DataSet

        Try
            Dim sqlparams(1) As SqlParameter
            sqlparams(0) = New SqlParameter("@locCode", strLoc)
            sqlparams(1) = New SqlParameter("@tecCode", strTech)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_waiting_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Waiting Phone Report ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Seven inputs for spr_ser_rep_detailed_consumption. The two date strings pass through
    ''' InvertDateMonth first, while showroom, workshop, part code, status and location type go
    ''' unchanged.
    ''' </summary>
    Public Function GetDetailedConsumptionRep(
       ByVal showroom As String, ByVal workshop As String _
       , ByVal date_from As String, ByVal date_to As String _
       , ByVal partCode As String, ByVal status As String _
       , ByVal locType As String _
       ) As DataSet

        Try
            Dim sqlparams(6) As SqlParameter
            sqlparams(0) = New SqlParameter("@showroom", showroom)
            sqlparams(1) = New SqlParameter("@workshop", workshop)
            sqlparams(2) = New SqlParameter("@datefrom", clsCommonFunctions.InvertDateMonth(date_from))
            sqlparams(3) = New SqlParameter("@dateto", clsCommonFunctions.InvertDateMonth(date_to))
            sqlparams(4) = New SqlParameter("@partCode", partCode)
            sqlparams(5) = New SqlParameter("@status", status)
            sqlparams(6) = New SqlParameter("@locType", locType)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString) _
            , CommandType.StoredProcedure, "spr_ser_rep_detailed_consumption", sqlparams)

            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Detailed Consumption Report ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Makes the same call, with the same InvertDateMonth conversion of both dates, as
    ''' GetDetailedConsumptionRep.
    ''' </summary>
    Public Function GetDetailedConsumptionRep2008(
       ByVal showroom As String, ByVal workshop As String _
       , ByVal date_from As String, ByVal date_to As String _
       , ByVal partCode As String, ByVal status As String _
       , ByVal locType As String _
       ) As DataSet

        Try
            Dim sqlparams(6) As SqlParameter
            sqlparams(0) = New SqlParameter("@showroom", showroom)
            sqlparams(1) = New SqlParameter("@workshop", workshop)
            sqlparams(2) = New SqlParameter("@datefrom", clsCommonFunctions.InvertDateMonth(date_from))
            sqlparams(3) = New SqlParameter("@dateto", clsCommonFunctions.InvertDateMonth(date_to))
            sqlparams(4) = New SqlParameter("@partCode", partCode)
            sqlparams(5) = New SqlParameter("@status", status)
            sqlparams(6) = New SqlParameter("@locType", locType)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString) _
            , CommandType.StoredProcedure, "spr_ser_rep_detailed_consumption", sqlparams)

            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Detailed Consumption Report ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' A variant of the detailed consumption report that takes typed Date values and sends them
    ''' without InvertDateMonth. It has no status input and calls
    ''' spr_ser_rep_detailed_consumption_with.
    ''' </summary>
    Public Function GetDetailedConsumptionWithRep( _
       ByVal showroom As String, ByVal workshop As String _
       , ByVal date_from As Date, ByVal date_to As Date _
       , ByVal partCode As String _
       , ByVal locType As String _
       ) As DataSet

        Try
            Dim sqlparams(5) As SqlParameter
            sqlparams(0) = New SqlParameter("@showroom", showroom)
            sqlparams(1) = New SqlParameter("@workshop", workshop)
            sqlparams(2) = New SqlParameter("@datefrom", date_from)
            sqlparams(3) = New SqlParameter("@dateto", date_to)
            sqlparams(4) = New SqlParameter("@partCode", partCode)
            sqlparams(5) = New SqlParameter("@locType", locType)


            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString) _
            , CommandType.StoredProcedure, "spr_ser_rep_detailed_consumption_with", sqlparams)

            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Detailed Consumption Report ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Makes the same spr_ser_rep_detailed_consumption_with call as GetDetailedConsumptionWithRep.
    ''' </summary>
    Public Function GetDetailedConsumptionWithRep2008( _
       ByVal showroom As String, ByVal workshop As String _
       , ByVal date_from As Date, ByVal date_to As Date _
       , ByVal partCode As String _
       , ByVal locType As String _
       ) As DataSet

        Try
            Dim sqlparams(5) As SqlParameter
            sqlparams(0) = New SqlParameter("@showroom", showroom)
            sqlparams(1) = New SqlParameter("@workshop", workshop)
            sqlparams(2) = New SqlParameter("@datefrom", date_from)
            sqlparams(3) = New SqlParameter("@dateto", date_to)
            sqlparams(4) = New SqlParameter("@partCode", partCode)
            sqlparams(5) = New SqlParameter("@locType", locType)


            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString) _
            , CommandType.StoredProcedure, "spr_ser_rep_detailed_consumption_with", sqlparams)

            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Detailed Consumption Report ")
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' showAll is passed as a plain string, so the values it accepts are defined by
    ''' spr_ser_due_report, not here.
    ''' </summary>
    Public Function GetDuePhoneRep(ByVal strLoc As String, ByVal strTech As String, ByVal showAll As String) As DataSet
        Try
            Dim sqlparams(2) As SqlParameter
            sqlparams(0) = New SqlParameter("@locCode", strLoc)
            sqlparams(1) = New SqlParameter("@tecCode", strTech)
            sqlparams(2) = New SqlParameter("@showAll", showAll)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_due_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Pending Phone Report ")
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' CDate parses the incoming strings with the current culture, and they are written out again
    ''' as yyyy-MM-dd, so the procedure always receives one fixed form. Text that CDate cannot read
    ''' raises InvalidCastException, which is logged and rethrown.
    ''' </summary>
    Public Function get_tech_rpt_new(ByVal dtfrom As String, ByVal dtto As String, ByVal user_name As String) As DataSet

        Try
            Dim sqlparams(2) As SqlParameter

            sqlparams(0) = New SqlParameter("@dtfrom", CDate(dtfrom).ToString("yyyy-MM-dd"))
            sqlparams(1) = New SqlParameter("@dtto", CDate(dtto).ToString("yyyy-MM-dd"))
            sqlparams(2) = New SqlParameter("@user_name", user_name)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_tech_rpt", sqlparams)

            Return ds

        Catch exc As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(exc, " :- tech report in get tech_rpt_new ")
            Throw exc
        End Try
    End Function
    ''' <summary>
    ''' Makes the same spr_tech_rpt call, with the same date normalisation, as get_tech_rpt_new.
    ''' </summary>
    Public Function get_tech_rpt_new2008(ByVal dtfrom As String, ByVal dtto As String, ByVal user_name As String) As DataSet

        Try
            Dim sqlparams(2) As SqlParameter

            sqlparams(0) = New SqlParameter("@dtfrom", CDate(dtfrom).ToString("yyyy-MM-dd"))
            sqlparams(1) = New SqlParameter("@dtto", CDate(dtto).ToString("yyyy-MM-dd"))
            sqlparams(2) = New SqlParameter("@user_name", user_name)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_tech_rpt", sqlparams)

            Return ds

        Catch exc As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(exc, " :- tech report in get tech_rpt_new ")
            Throw exc
        End Try
    End Function

    ''' <summary>
    ''' Lists swap records with their location. strSearch is appended directly after the join with
    ''' no WHERE of its own, so a non-empty value must start with a space and WHERE, as in " where
    ''' location.loc_code='X'". A Nothing value becomes "" under &amp;, which returns every swap
    ''' record whose location exists; the inner join drops the rest.
    ''' </summary>
    Public Function GetSwapInventoryRep(ByVal strSearch As String) As DataSet
        Try
            Dim strSql As String = "SELECT location.loc_code, mobile_slno, box_no, model_code, repair_status_type" _
                  & " FROM tbl_ser_swap_rec inner join tbl_mst_location location on (location.loc_code = tbl_ser_swap_rec.loc_code )" & strSearch
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Swap Inventory ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Five inputs go to spr_ser_SwapModelwise; here strSearch is sent as a parameter value, not
    ''' added to a query text.
    ''' </summary>
    Public Function GetSwapModelwiseRep(ByVal strLoc As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date, ByVal strSearch As String, ByVal locType As String) As DataSet
        Try
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@strLoc", strLoc)
            sqlParams(1) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlParams(2) = New SqlParameter("@strDateTo", dtDateTo)
            sqlParams(3) = New SqlParameter("@strSearch", strSearch)
            sqlParams(4) = New SqlParameter("@locType", locType)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_SwapModelwise", sqlParams)
            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Swap Modelwise ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Makes the same spr_ser_SwapModelwise call as GetSwapModelwiseRep.
    ''' </summary>
    Public Function GetSwapModelwiseRep2008(ByVal strLoc As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date, ByVal strSearch As String, ByVal locType As String) As DataSet
        Try
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@strLoc", strLoc)
            sqlParams(1) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlParams(2) = New SqlParameter("@strDateTo", dtDateTo)
            sqlParams(3) = New SqlParameter("@strSearch", strSearch)
            sqlParams(4) = New SqlParameter("@locType", locType)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_SwapModelwise", sqlParams)
            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Swap Modelwise ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The date strings are normalised through CDate to yyyy-MM-dd before reaching
    ''' spr_ser_order_view. An empty string makes CDate throw, so both dates are required.
    ''' </summary>
    Public Function GetOrderSummaryRep(ByVal strLoc As String, ByVal strDateFrom As String, ByVal strDateTo As String) As DataSet
        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@strLoc", strLoc)
            sqlParams(1) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlParams(2) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_order_view", sqlParams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Service Order Summary ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Makes the same spr_ser_order_view call, with the same date normalisation, as
    ''' GetOrderSummaryRep.
    ''' </summary>
    Public Function GetOrderSummaryRep2008(ByVal strLoc As String, ByVal strDateFrom As String, ByVal strDateTo As String) As DataSet
        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@strLoc", strLoc)
            sqlParams(1) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlParams(2) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_order_view", sqlParams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Service Order Summary ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader pairing each order's location with its handset's warranty fcc_set,
    ''' for orders whose trn_dt falls in the range. Style 120 cut to 10 characters gives yyyy-mm-dd,
    ''' and comparing those strings with BETWEEN covers whole days at both ends: a range from day 1
    ''' to day 3 includes an order at day 3 23:59. An order whose serial has several warranty rows
    ''' appears once for each of them.
    ''' </summary>
    Public Function GetOrderDetails(ByVal strDateFrom As String, ByVal strDateTo As String) As SqlDataReader
        Try

            Dim dr As SqlDataReader
            Dim strSql As String = "select o.loc_code,w.fcc_set from tbl_gen_warranty as w, tbl_ser_order as o where (w.mobile_slno=o.mobile_slno) AND (Convert(varchar(10),  o.trn_dt, 120)  BETWEEN '" & CDate(strDateFrom).ToString("yyyy-MM-dd") & "' AND '" & CDate(strDateTo).ToString("yyyy-MM-dd") & "')"
            dr = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return dr
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Service Order Details ")
            Throw ex
        End Try
    End Function

    Public Function GetSpareConsumedRep(ByVal strLoc As String, ByVal strDateFrom As String, ByVal strDateTo As String, ByVal loc_type As String) As DataSet
        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@strLoc", strLoc)
            sqlParams(1) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlParams(2) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))
            sqlParams(3) = New SqlParameter("@locType", loc_type)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_spare_consume", sqlParams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Spare Consume Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Makes the same spr_ser_spare_consume call as GetSpareConsumedRep.
    ''' </summary>
    Public Function GetSpareConsumedRep2008(ByVal strLoc As String, ByVal strDateFrom As String, ByVal strDateTo As String, ByVal loc_type As String) As DataSet
        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@strLoc", strLoc)
            sqlParams(1) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlParams(2) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))
            sqlParams(3) = New SqlParameter("@locType", loc_type)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_spare_consume", sqlParams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Spare Consume Report ")
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Sends the location and the normalised date range to spr_ser_min_qty; an empty date string
    ''' throws in CDate before the call.
    ''' </summary>
    Public Function GetSpareMinQty(ByVal strLoc As String, ByVal strDateFrom As String, ByVal strDateTo As String) As DataSet
        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@strLoc", strLoc)
            sqlParams(1) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlParams(2) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_min_qty", sqlParams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Spare Consume Report ")
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Sends the same procedure and parameters as GetSpareMinQty, but its catch rethrows without
    ''' writing a log entry.
    ''' </summary>
    Public Function GetSpareMinQty2008(ByVal strLoc As String, ByVal strDateFrom As String, ByVal strDateTo As String) As DataSet
        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@strLoc", strLoc)
            sqlParams(1) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlParams(2) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_min_qty", sqlParams)
            Return ds

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists estimate lines for orders whose logistics-out date is one given calendar day, joined
    ''' with the part, the estimate header, the technician user and the warranty. The billing type,
    ''' fcc_set and chargeable filters are each added only when their argument is non-empty. A
    ''' strLoc of exactly "All" skips the workshop and location-type filters; any other value is
    ''' used as a workshop code.
    ''' </summary>
    Public Function GetTechSpareConsumedRep(ByVal strLoc As String, ByVal logistic_out_date As Date _
                                            , ByVal billingType As String _
                                            , ByVal ZenvatraSet As String _
                                            , ByVal charge As String _
                                            , ByVal locType As String _
                                            ) As DataSet
        Try
            ' These three strings hold optional SQL fragments. Each stays empty while its filter
            ' is off, and each fragment's parameter is added in the same step that builds the
            ' fragment.
            Dim strOR As String = ""
            Dim strZenvatraSer As String = ""
            Dim strCharge As String = ""
            Dim ds As DataSet
            Dim strSql As String
            Dim sqlParams As New List(Of SqlParameter)

            If billingType <> "" Then
                strOR &= "and o.billing_type = @billing_type "
                sqlParams.Add(New SqlParameter("@billing_type", billingType.Trim))
            End If
            If ZenvatraSet <> "" Then
                strZenvatraSer &= "and w.fcc_set = @fcc_set"
                sqlParams.Add(New SqlParameter("@fcc_set", ZenvatraSet.Trim))
            End If
            If charge <> "" Then
                ' Both sides are trimmed, so a value padded with spaces, whether from the caller
                ' or in the table, still compares equal.
                strCharge &= " and ltrim(rtrim(d.chargeable)) = @chargeable"
                sqlParams.Add(New SqlParameter("@chargeable", charge.Trim))
            End If

            strSql = ""
            ' Equals is case-sensitive and throws a NullReferenceException on a Nothing strLoc,
            ' which is logged and rethrown.
            If Not strLoc.Equals("All") Then

                strSql = " SELECT o.ord_no,(select loc_name from tbl_mst_location where loc_code = o.wksp_code) as wksp_code,o.model_code,o.rpt_problem,o.billing_type,o.remarks careRemarks , u.user_name,d.part_code,s.stk_desc,d.qty_received,d.chargeable,w.fcc_set Zenvatra_Set ,"
                ' net_estimate adds labour, workshop charge, spares and maintenance_disc after
                ' converting each to float. The discount is added, not subtracted: 10, 5, 20 and 3
                ' give 38. A NULL in any of the four makes net_estimate NULL.
                strSql &= " h.labour_charge,h.wksp_charge,h.total_spares_charge,h.maintenance_disc,h.tech_rmk techRemarks ,convert(float,h.labour_charge) + convert(float,h.wksp_charge) + convert(float,h.total_spares_charge) + convert(float,h.maintenance_disc) net_estimate,o.qlty_approved_status ,d.spares_charge  sel_price,w.wty_nol_end_dt,o.mobile_slno"
                ' The location table is joined only in this branch, where the location type is
                ' checked; the All branch has no location-type condition.
                strSql &= " FROM tbl_ser_order o, tbl_mst_stock s,tbl_ser_ord_estimate_det d,tbl_ser_ord_estimate_hdr h,tbl_mst_user u,tbl_gen_warranty w ,tbl_mst_location location "
                strSql &= " WHERE o.ord_no = d.ord_no AND o.ord_no = h.ord_no "
                strSql &= " AND" & vbTab & "s.stk_code=d.part_code "
                strSql &= " AND" & vbTab & "u.user_code=o.tech_code "
                strSql &= " AND o.mobile_slno = w.mobile_slno "
                strSql &= " AND location.loc_code = o.wksp_code "
                strSql &= " AND location.loc_type = @locType "
                ' The optional fragments are separated by single spaces, and each begins with
                ' "and", so any combination of them, including none, keeps the WHERE clause valid.
                strSql &= " AND" & vbTab & "wksp_code=@wksp_code " & strOR & " " & strZenvatraSer & " " & strCharge & " "
                ' The day is written as yyyy/MM/dd to match CONVERT style 111, so the string
                ' equality selects every order whose logistic_out_dt falls on that day, whatever
                ' its time.
                strSql &= " AND" & vbTab & "CONVERT(varchar(10),o.logistic_out_dt,111) = '" & logistic_out_date.ToString("yyyy/MM/dd") & "' "
                strSql &= " ORDER BY o.ord_no "
                ' The parameters for the single-workshop case are added only here, because the All
                ' query never refers to @locType or @wksp_code.
                sqlParams.Add(New SqlParameter("@locType", If(locType, "")))
                sqlParams.Add(New SqlParameter("@wksp_code", strLoc.Trim))

            Else
                ' Uses the same columns without the location join or the location-type condition,
                ' so orders from workshops of every type are included.
                strSql = " SELECT o.ord_no,(select loc_name from tbl_mst_location where loc_code = o.wksp_code) as wksp_code,o.model_code,o.rpt_problem,o.billing_type,o.remarks careRemarks , u.user_name,d.part_code,s.stk_desc,d.qty_received,d.chargeable,w.fcc_set Zenvatra_Set ,"
                strSql &= " h.labour_charge,h.wksp_charge,h.total_spares_charge,h.maintenance_disc,h.tech_rmk techRemarks ,convert(float,h.labour_charge) + convert(float,h.wksp_charge) + convert(float,h.total_spares_charge) + convert(float,h.maintenance_disc) net_estimate,o.qlty_approved_status,d.spares_charge  sel_price,w.wty_nol_end_dt,o.mobile_slno "
                strSql &= " FROM tbl_ser_order o, tbl_mst_stock s,tbl_ser_ord_estimate_det d,tbl_ser_ord_estimate_hdr h,tbl_mst_user u,tbl_gen_warranty w "
                strSql &= " WHERE o.ord_no = d.ord_no AND o.ord_no = h.ord_no "
                strSql &= " AND" & vbTab & "s.stk_code=d.part_code "
                strSql &= " AND" & vbTab & "u.user_code=o.tech_code "
                strSql &= " AND o.mobile_slno = w.mobile_slno " & strOR & " " & strZenvatraSer & " " & strCharge & " "
                strSql &= " AND" & vbTab & "CONVERT(varchar(10),o.logistic_out_dt,111) = '" & logistic_out_date.ToString("yyyy/MM/dd") & "' "
                strSql &= " ORDER BY o.ord_no "
            End If

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, sqlParams.ToArray())
            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Technician Spare Consume Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends the location and the normalised date range to spr_ser_spare_consume_statistics; the
    ''' log entry uses the exception's own message as its context text.
    ''' </summary>
    Public Function GetSpareConsumedStatisticsRep(ByVal strLoc As String, ByVal strDateFrom As String, ByVal strDateTo As String) As DataSet
        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@strLoc", strLoc)
            sqlParams(1) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlParams(2) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_spare_consume_statistics", sqlParams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, ex.Message)
            Throw ex
        End Try
    End Function


    Public Function GetSpareConsumedStatisticsRep2(ByVal strLoc As String, ByVal strStkCode As String, ByVal strDateFrom As String, ByVal strDateTo As String) As DataSet
        Try
            If strStkCode.Equals("") Then
                Dim sqlParams(2) As SqlParameter
                sqlParams(0) = New SqlParameter("@strLoc", strLoc)
                sqlParams(1) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
                sqlParams(2) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))

                Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_spare_consume_statistics_updated", sqlParams)
                Return ds
            End If
            ' This is reached only with a non-empty strStkCode, because the empty case has already
            ' returned above.
            Dim sqlParams2(3) As SqlParameter
            sqlParams2(0) = New SqlParameter("@strLoc", strLoc)
            sqlParams2(1) = New SqlParameter("@strStkCode", strStkCode)
            sqlParams2(2) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlParams2(3) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))

            Dim ds2 As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_spare_consume_statistics_updated2", sqlParams2)
            Return ds2

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, ex.Message)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Builds a per-part consumption query over spare_consumption_view, joined to the location
    ''' named by cre_loc, with quantity totals for each billing type. There is no Try block, so
    ''' failures reach the caller without a log entry.
    ''' </summary>
    Public Function GetSpareConsumedRep2(
    ByVal strloc As String, _
    ByVal strwrk As String, _
    ByVal strDateFrom As String, _
    ByVal strDateTo As String, _
    ByVal locType As String _
    ) As DataSet
        '*****Code against Consumption Details BY Spare *******

        ''*** Report Changed ****06.03.2007
        Dim sqlParams As New List(Of SqlParameter)
        ' The view's loc_name is labelled Workshop, and the joined table's name is labelled
        ' Showroom because d is matched on a.cre_loc.
        Dim consSqlBasic As String = "select (a.loc_name)Workshop,"
        consSqlBasic &= vbTab & "(d.loc_name)Showroom, "
        consSqlBasic &= vbTab & "a.model_code," & vbTab & "a.part_code," & _
                        vbTab & "a.stk_desc,        a.stk_code," & vbTab & "a.est_loc, "
        consSqlBasic &= vbTab & "a.cre_loc,"

        consSqlBasic &= vbTab & "a.sel_price,"


        ' Each total is a correlated subquery over the whole view that matches on part, cre_loc
        ' and loc_name only. The date range and est_loc filter below limit which rows are listed,
        ' not what these sums count. IsNull turns a sum over no rows into 0.
        consSqlBasic &= " IsNull((select sum(qty) from spare_consumption_view B where billing_type ='F' "
        consSqlBasic &= " and b.part_code = a.part_code"
        consSqlBasic &= " and b.cre_loc   = a.cre_loc"
        consSqlBasic &= vbTab & "and b.loc_name = a.loc_name),0) Full_Charge,"


        consSqlBasic &= " IsNull((select sum(qty) from spare_consumption_view C where billing_type ='C' "
        consSqlBasic &= " and C.part_code = a.part_code "
        consSqlBasic &= " and C.cre_loc   = a.cre_loc"
        consSqlBasic &= " and C.loc_name = a.loc_name),0) Warranty_Charge, "

        ' Inside this subquery, D names the view and shadows the outer location alias d, because
        ' SQL names are case-insensitive; D.part_code therefore refers to the view.
        consSqlBasic &= " IsNull((select sum(qty) from spare_consumption_view D where billing_type ='W' "
        consSqlBasic &= " and D.part_code = a.part_code "
        consSqlBasic &= " and D.cre_loc   = a.cre_loc "
        consSqlBasic &= " and D.loc_name = a.loc_name),0)Warranty,  "

        ' Total adds up every billing type, not only F, C and W. With 2, 1 and 0 of those and 4 of
        ' another type, Total is 7 while the three columns add up to 3.
        consSqlBasic &= " IsNull((select IsNull(sum(qty),0) from spare_consumption_view B where  b.part_code = a.part_code "
        consSqlBasic &= " and b.cre_loc   = a.cre_loc "
        consSqlBasic &= " and b.loc_name = a.loc_name),0)Total"

        ' There is no GROUP BY or DISTINCT, so each view row that passes the filters is its own
        ' output row, and rows for the same part and location repeat the same totals.
        consSqlBasic &= " FROM spare_consumption_view A,tbl_mst_location d"
        consSqlBasic &= " where a.cre_loc = d.loc_code"
        ' The date filter is skipped only when both strings are empty, with Nothing counting as
        ' empty; if only one is given, CDate of the other throws InvalidCastException. The dates
        ' are written into the text as yyyy-MM-dd, and the inclusive upper bound is the day after
        ' strDateTo.
        If Not (strDateFrom = String.Empty And strDateTo = String.Empty) Then
            consSqlBasic &= " and DT   between '" & CDate(strDateFrom).ToString("yyyy-MM-dd") & "' and DATEADD(DAY, 1, '" & CDate(strDateTo).ToString("yyyy-MM-dd") & "')"
        End If

        ' The "All" test is case-sensitive. Any other value, including "", is used as a cre_loc
        ' code and also brings in the location-type condition; with "All", the location type is
        ' not checked at all.
        If strloc <> "All" Then
            consSqlBasic &= " AND cre_loc=@cre_loc and d.loc_type = @loc_type"
            sqlParams.Add(New SqlParameter("@cre_loc", If(strloc, "")))
            sqlParams.Add(New SqlParameter("@loc_type", If(locType, "")))
        End If

        ' est_loc is filtered in the same way, independently of the cre_loc filter.
        If strwrk <> "All" Then
            consSqlBasic &= " AND est_loc=@est_loc"
            sqlParams.Add(New SqlParameter("@est_loc", If(strwrk, "")))
        End If
        Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, consSqlBasic, sqlParams.ToArray())

    End Function


    ''' <summary>
    ''' Uses the same query, filters and parameter handling as GetSpareConsumedRep2, and likewise
    ''' has no Try block, so failures are not logged here.
    ''' </summary>
    Public Function GetSpareConsumedRep22008(
ByVal strloc As String, _
ByVal strwrk As String, _
ByVal strDateFrom As String, _
ByVal strDateTo As String, _
    ByVal locType As String _
) As DataSet
        '*****Code against Consumption Details BY Spare *******

        ''*** Report Changed ****06.03.2007
        Dim sqlParams As New List(Of SqlParameter)
        Dim consSqlBasic As String = "select (a.loc_name)Workshop,"
        consSqlBasic &= vbTab & "(d.loc_name)Showroom, "
        consSqlBasic &= vbTab & "a.model_code," & vbTab & "a.part_code," & _
                        vbTab & "a.stk_desc,        a.stk_code," & vbTab & "a.est_loc, "
        consSqlBasic &= vbTab & "a.cre_loc,"

        consSqlBasic &= vbTab & "a.sel_price,"


        consSqlBasic &= " IsNull((select sum(qty) from spare_consumption_view B where billing_type ='F' "
        consSqlBasic &= " and b.part_code = a.part_code"
        consSqlBasic &= " and b.cre_loc   = a.cre_loc"
        consSqlBasic &= vbTab & "and b.loc_name = a.loc_name),0) Full_Charge,"


        consSqlBasic &= " IsNull((select sum(qty) from spare_consumption_view C where billing_type ='C' "
        consSqlBasic &= " and C.part_code = a.part_code "
        consSqlBasic &= " and C.cre_loc   = a.cre_loc"
        consSqlBasic &= " and C.loc_name = a.loc_name),0) Warranty_Charge, "

        consSqlBasic &= " IsNull((select sum(qty) from spare_consumption_view D where billing_type ='W' "
        consSqlBasic &= " and D.part_code = a.part_code "
        consSqlBasic &= " and D.cre_loc   = a.cre_loc "
        consSqlBasic &= " and D.loc_name = a.loc_name),0)Warranty,  "

        consSqlBasic &= " IsNull((select IsNull(sum(qty),0) from spare_consumption_view B where  b.part_code = a.part_code "
        consSqlBasic &= " and b.cre_loc   = a.cre_loc "
        consSqlBasic &= " and b.loc_name = a.loc_name),0)Total"

        consSqlBasic &= " FROM spare_consumption_view A,tbl_mst_location d"
        consSqlBasic &= " where a.cre_loc = d.loc_code"
        If Not (strDateFrom = String.Empty And strDateTo = String.Empty) Then
            consSqlBasic &= " and DT   between '" & CDate(strDateFrom).ToString("yyyy-MM-dd") & "' and DATEADD(DAY, 1, '" & CDate(strDateTo).ToString("yyyy-MM-dd") & "')"
        End If

        If strloc <> "All" Then
            consSqlBasic &= " AND cre_loc=@cre_loc and d.loc_type = @loc_type"
            sqlParams.Add(New SqlParameter("@cre_loc", If(strloc, "")))
            sqlParams.Add(New SqlParameter("@loc_type", If(locType, "")))
        End If

        If strwrk <> "All" Then
            consSqlBasic &= " AND est_loc=@est_loc"
            sqlParams.Add(New SqlParameter("@est_loc", If(strwrk, "")))
        End If
        Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, consSqlBasic, sqlParams.ToArray())

    End Function

    Public Function GetDailyMaintananceRep(ByVal strLoc As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date, ByVal strLocs As String) As DataSet
        Try
            Dim sqlparams(3) As SqlParameter
            sqlparams(0) = New SqlParameter("@strLoc", strLoc)
            sqlparams(1) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlparams(2) = New SqlParameter("@strDateTo", dtDateTo)
            sqlparams(3) = New SqlParameter("@Loc", strLocs)
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_daily_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Daily Maintanance Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Makes the same spr_ser_daily_report call as GetDailyMaintananceRep.
    ''' </summary>
    Public Function GetDailyMaintananceRep2008(ByVal strLoc As String, ByVal dtDateFrom As Date, ByVal dtDateTo As Date, ByVal strLocs As String) As DataSet
        Try
            Dim sqlparams(3) As SqlParameter
            sqlparams(0) = New SqlParameter("@strLoc", strLoc)
            sqlparams(1) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlparams(2) = New SqlParameter("@strDateTo", dtDateTo)
            sqlparams(3) = New SqlParameter("@Loc", strLocs)
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_daily_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Daily Maintanance Report ")
            Throw ex
        End Try
    End Function

    Public Function GetMobileLifetime(ByVal strLoc As String, ByVal dtDateFrom As DateTime, ByVal dtDateTo As DateTime, ByVal locType As String) As DataSet
        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@wrk_shop", strLoc)
            sqlParams(1) = New SqlParameter("@dt_fr", dtDateFrom)
            sqlParams(2) = New SqlParameter("@dt_to", dtDateTo)
            sqlParams(3) = New SqlParameter("@locType", locType)
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_ord_mobile_lifetime", sqlParams)
            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing mobile Lifetime Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Makes the same spr_ser_ord_mobile_lifetime call as GetMobileLifetime.
    ''' </summary>
    Public Function GetMobileLifetime2008(ByVal strLoc As String, ByVal dtDateFrom As DateTime, ByVal dtDateTo As DateTime, ByVal locType As String) As DataSet
        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@wrk_shop", strLoc)
            sqlParams(1) = New SqlParameter("@dt_fr", dtDateFrom)
            sqlParams(2) = New SqlParameter("@dt_to", dtDateTo)
            sqlParams(3) = New SqlParameter("@locType", locType)
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_ord_mobile_lifetime", sqlParams)
            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing mobile Lifetime Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists orders with status 18 that have a successor order, found through b.ord_no_prev
    ''' pointing back at them, and a status-17 history row whose logout date is in the range,
    ''' filtered by the original workshop's location type. The two workshop-name subqueries have no
    ''' alias, so the filled table gives those columns generated names and they are best read by
    ''' position.
    ''' </summary>
    Public Function GetWorkshopChangeRep(ByVal dtFrom As Date, ByVal dtTo As Date, ByVal locType As String) As DataSet
        Dim strSql As String
        Try
            strSql = "select c.logout_dt,a.mobile_slno,a.ord_no,(select loc_name from tbl_mst_location where loc_code =a.wksp_code),a.ord_no_new,(select loc_name from tbl_mst_location where loc_code =b.wksp_code)"
            strSql &= " from tbl_ser_order a ,tbl_ser_order b, tbl_ser_order_status c , tbl_mst_location location"
            ' Several status-17 rows for one order, or several orders naming it as ord_no_prev,
            ' each add another row.
            strSql &= " where a.ord_no = b.ord_no_prev And a.status = 18 And a.ord_no = c.ord_no And c.status = 17 "
            ' logout_dt is cut to yyyy-mm-dd by style 120 and compared as text. The fixed-width
            ' form sorts like the dates it stands for, so both ends cover whole days inclusively.
            strSql &= " and CONVERT(VARCHAR(10),c.logout_dt,120)>= '" & dtFrom.ToString("yyyy-MM-dd") & "' and CONVERT(VARCHAR(10),c.logout_dt,120) <= '" & dtTo.ToString("yyyy-MM-dd") & "'"
            strSql &= " and a.wksp_code = location.loc_code and location.loc_type = @locType"
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@locType", If(locType, "")))
            Return ds
        Catch ex As Exception
            Dim objLogHandler As New fccException
            objLogHandler.GetErrorMessage(ex, "while calling GetWorkshopChangeRep()of clsSerReportHandler")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same joins and filters as GetWorkshopChangeRep and returns billing_type and
    ''' rpt_problem as two extra columns after the original six.
    ''' </summary>
    Public Function GetWorkshopChangeRepNew(ByVal dtFrom As Date, ByVal dtTo As Date, ByVal locType As String) As DataSet
        Dim strSql As String
        Try
            strSql = "select c.logout_dt,a.mobile_slno,a.ord_no,(select loc_name from tbl_mst_location where loc_code =a.wksp_code),a.ord_no_new,(select loc_name from tbl_mst_location where loc_code =b.wksp_code) "
            strSql &= " ,a.billing_type,a.rpt_problem  "
            strSql &= " from tbl_ser_order a ,tbl_ser_order b, tbl_ser_order_status c , tbl_mst_location location"
            strSql &= " where a.ord_no = b.ord_no_prev And a.status = 18 And a.ord_no = c.ord_no And c.status = 17 "
            strSql &= " and CONVERT(VARCHAR(10),c.logout_dt,120)>= '" & dtFrom.ToString("yyyy-MM-dd") & "' and CONVERT(VARCHAR(10),c.logout_dt,120) <= '" & dtTo.ToString("yyyy-MM-dd") & "'"
            strSql &= " and a.wksp_code = location.loc_code and location.loc_type = @locType"
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@locType", If(locType, "")))
            Return ds
        Catch ex As Exception
            Dim objLogHandler As New fccException
            objLogHandler.GetErrorMessage(ex, "while calling GetWorkshopChangeRep()of clsSerReportHandler")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader from spr_ser_dailyDetails_report for a typed Date range with no
    ''' location input; the caller must close it.
    ''' </summary>
    Public Function GetdDailyDetails(ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As SqlDataReader
        Try
            Dim sqlparams(1) As SqlParameter
            sqlparams(0) = New SqlParameter("@strDateFrom", dtDateFrom)
            sqlparams(1) = New SqlParameter("@strDateTo", dtDateTo)

            Dim dr As SqlDataReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_dailyDetails_report", sqlparams)
            Return dr

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Daily Details ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Counts tool and equipment header rows with this equipment number; 0 means the number is not
    ''' known.
    ''' </summary>
    Public Function listEqptNumber(ByVal strEqptNo As String) As Integer
        Try
            Dim strSql As String = "SELECT COUNT(equip_no) FROM tbl_mst_tool_equip_hdr WHERE equip_no = @equip_no"

            Dim cnt As Integer
            cnt = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@equip_no", If(strEqptNo, "")))
            Return cnt
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Checking Equipment number exist or not ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends the workshop, the equipment number and the CDate-normalised range to
    ''' spr_ser_Callibration_report; an empty date string throws before the call is made.
    ''' </summary>
    Public Function GetCallibrationRep(ByVal strwkspLoc As String, ByVal strEqptNo As String, ByVal strDateFrom As String, ByVal strDateTo As String) As DataSet
        Try
            Dim sqlparams(3) As SqlParameter
            sqlparams(0) = New SqlParameter("@wkspLoc", strwkspLoc)
            sqlparams(1) = New SqlParameter("@EqptNo", strEqptNo)
            sqlparams(2) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlparams(3) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_Callibration_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Callibration Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Makes the same spr_ser_Callibration_report call as GetCallibrationRep.
    ''' </summary>
    Public Function GetCallibrationRep2008(ByVal strwkspLoc As String, ByVal strEqptNo As String, ByVal strDateFrom As String, ByVal strDateTo As String) As DataSet
        Try
            Dim sqlparams(3) As SqlParameter
            sqlparams(0) = New SqlParameter("@wkspLoc", strwkspLoc)
            sqlparams(1) = New SqlParameter("@EqptNo", strEqptNo)
            sqlparams(2) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlparams(3) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_Callibration_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing Callibration Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Forwards the customer code, the serial and an option string unchanged to
    ''' spr_ser_CallCenter_report.
    ''' </summary>
    Public Function GetCallCenterRep(ByVal strCustCode As String, ByVal strSrNo As String, ByVal strOption As String) As DataSet
        Try
            Dim sqlparams(2) As SqlParameter
            sqlparams(0) = New SqlParameter("@CustCode", strCustCode)
            sqlparams(1) = New SqlParameter("@SrNo", strSrNo)
            sqlparams(2) = New SqlParameter("@Option", strOption)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_CallCenter_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing CallCenter Report ")
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Makes the same spr_ser_CallCenter_report call as GetCallCenterRep.
    ''' </summary>
    Public Function GetCallCenterRep2008(ByVal strCustCode As String, ByVal strSrNo As String, ByVal strOption As String) As DataSet
        Try
            Dim sqlparams(2) As SqlParameter
            sqlparams(0) = New SqlParameter("@CustCode", strCustCode)
            sqlparams(1) = New SqlParameter("@SrNo", strSrNo)
            sqlparams(2) = New SqlParameter("@Option", strOption)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_CallCenter_report", sqlparams)
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing CallCenter Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Picks one of three invoice-line queries according to which inputs are filled. With no
    ''' customer code, it searches by serial alone; with a customer code and no serial, it lists all
    ''' of that customer's lines; with both, it narrows to that customer and serial. Nothing counts
    ''' as empty in these tests.
    ''' </summary>
    Public Function GetCallCenterInvoiceRep(ByVal strCustCode As String, ByVal strSrNo As String) As DataSet
        Try
            Dim strSql As String

            If strCustCode = "" Then
                ' With no customer code the serial is used even if it is empty too, and then only
                ' lines whose mobile_slno is "" match.
                strSql = "select ih.inv_no,stk_code,stk_desc,mobile_slno,model_code,pmt_amt from tbl_ser_invoice_hdr as ih, tbl_ser_invoice_det as i where ih.inv_no=i.inv_no and mobile_slno=@mobile_slno"
            Else
                If strSrNo = "" Then
                    strSql = "select ih.inv_no,stk_code,stk_desc,mobile_slno,model_code,pmt_amt from tbl_ser_invoice_hdr as ih, tbl_ser_invoice_det as i where ih.inv_no=i.inv_no and custm_code = @custm_code"
                Else
                    strSql = "select ih.inv_no,stk_code,stk_desc,mobile_slno,model_code,pmt_amt from tbl_ser_invoice_hdr as ih, tbl_ser_invoice_det as i where ih.inv_no=i.inv_no and custm_code = @custm_code and mobile_slno=@mobile_slno"
                End If
            End If

            ' Both parameters are supplied every time, even when the chosen text uses only one.
            ' SQL Server accepts the unused one, so the query choice above is the only thing that
            ' varies between cases.
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@mobile_slno", If(strSrNo, "")), New SqlParameter("@custm_code", If(strCustCode, "")))
            Return ds

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- Listing CallCenter Report ")
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Totals qty_received per part, model and location over estimate lines flagged show_in_bill =
    ''' 'Y' whose order status is 13 or 14; the optional part code narrows the result to one part.
    ''' </summary>
    Public Function GetSparesNotInvoiced(Optional ByVal sPartCode As String = "") As Data.DataSet
        Try
            Dim sqlParams As New List(Of SqlParameter)
            Dim strSql As String = "select EST.part_code,STK.stk_desc,EST.model_code,EST.loc_code,LOC.loc_name,sum(EST.qty_received) as issued_qty "
            strSql = strSql & " from tbl_ser_ord_estimate_det EST, tbl_ser_order ORD,tbl_mst_stock STK,tbl_mst_location LOC where  "
            strSql = strSql & " EST.ord_no =ORD.ord_no and EST.part_code=STK.stk_code and LOC.loc_code=EST.loc_code and EST.show_in_bill='Y' and ORD.status in (13,14)"
            If sPartCode <> "" Then
                strSql &= " AND STK.stk_code=@stk_code"
                sqlParams.Add(New SqlParameter("@stk_code", sPartCode))
            End If

            ' The GROUP BY lists every column that is not summed, so a part used with two models
            ' or at two locations gives separate rows.
            strSql = strSql & " group by EST.part_code,STK.stk_desc,EST.model_code,EST.loc_code,LOC.loc_name"
            Dim ds As Data.DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, sqlParams.ToArray())
            Return ds
        Catch ex As Exception
            Dim objLogHandler As New fccException
            objLogHandler.GetErrorMessage(ex, ":-in Get SparesNotInvoiced of clsSerReportHandler")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs the same grouped query, with the same optional part filter, as GetSparesNotInvoiced.
    ''' </summary>
    Public Function GetSparesNotInvoiced2008(Optional ByVal sPartCode As String = "") As Data.DataSet
        Try
            Dim sqlParams As New List(Of SqlParameter)
            Dim strSql As String = "select EST.part_code,STK.stk_desc,EST.model_code,EST.loc_code,LOC.loc_name,sum(EST.qty_received) as issued_qty "
            strSql = strSql & " from tbl_ser_ord_estimate_det EST, tbl_ser_order ORD,tbl_mst_stock STK,tbl_mst_location LOC where  "
            strSql = strSql & " EST.ord_no =ORD.ord_no and EST.part_code=STK.stk_code and LOC.loc_code=EST.loc_code and EST.show_in_bill='Y' and ORD.status in (13,14)"
            If sPartCode <> "" Then
                strSql &= " AND STK.stk_code=@stk_code"
                sqlParams.Add(New SqlParameter("@stk_code", sPartCode))
            End If
            strSql = strSql & " group by EST.part_code,STK.stk_desc,EST.model_code,EST.loc_code,LOC.loc_name"
            Dim ds As Data.DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, sqlParams.ToArray())
            Return ds
        Catch ex As Exception
            Dim objLogHandler As New fccException
            objLogHandler.GetErrorMessage(ex, ":-in Get SparesNotInvoiced of clsSerReportHandler")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Sends the normalised dates, location, part code and location type to
    ''' spr_ser_spare_estimate_qty; an empty date string throws in CDate before the call.
    ''' </summary>
    Public Function listTotalSparesQtyLoc(ByVal locCode As String, ByVal partCode As String, ByVal dateFrom As String, ByVal dataTo As String, ByVal locType As String) As DataSet
        Try
            Dim sqlParams(5) As SqlParameter
            sqlParams(0) = New SqlParameter("@strDateFrom", CDate(dateFrom).ToString("yyyy-MM-dd"))
            sqlParams(1) = New SqlParameter("@strDateTo", CDate(dataTo).ToString("yyyy-MM-dd"))
            sqlParams(2) = New SqlParameter("@strloc", locCode)
            sqlParams(3) = New SqlParameter("@strPartCode", partCode)
            sqlParams(4) = New SqlParameter("@catCode", partCode)
            sqlParams(5) = New SqlParameter("@locTYpe", locType)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_spare_estimate_qty", sqlParams)

            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- list TotalSparesQtyLoc ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Makes the same spr_ser_spare_estimate_qty call as listTotalSparesQtyLoc.
    ''' </summary>
    Public Function listTotalSparesQtyLoc2008(ByVal locCode As String, ByVal partCode As String, ByVal dateFrom As String, ByVal dataTo As String, ByVal locType As String) As DataSet
        Try
            Dim sqlParams(5) As SqlParameter
            sqlParams(0) = New SqlParameter("@strDateFrom", CDate(dateFrom).ToString("yyyy-MM-dd"))
            sqlParams(1) = New SqlParameter("@strDateTo", CDate(dataTo).ToString("yyyy-MM-dd"))
            sqlParams(2) = New SqlParameter("@strloc", locCode)
            sqlParams(3) = New SqlParameter("@strPartCode", partCode)
            sqlParams(4) = New SqlParameter("@catCode", partCode)
            sqlParams(5) = New SqlParameter("@locTYpe", locType)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_spare_estimate_qty", sqlParams)

            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- list TotalSparesQtyLoc ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads the precomputed evaluation columns from View_Get_Final_Eval for each stock code and
    ''' adds part and model descriptions through inner joins, so codes missing from the stock or
    ''' model tables drop out. DISTINCT removes identical rows the joins produce, and onHand-eval is
    ''' computed per row: onHand 12 and eval 5 give 7.
    ''' </summary>
    Public Function GetEstimateOrder() As DataSet
        Try
            ' The alias 'onHand-eval' is quoted because a hyphen is not allowed in an unquoted
            ' name.
            Dim strSql As String = "SELECT  distinct View_Get_Final_Eval.stk_code,stk_desc,model_desc,lastMonth,lastLastMonth,MAX,AVG,disconected,total,HOT,HOTShortage,Both,eval,onHand,onHand-eval 'onHand-eval'"
            strSql = strSql + " from  View_Get_Final_Eval inner join tbl_mst_stock on View_Get_Final_Eval.stk_code=tbl_mst_stock.stk_code inner join tbl_mst_model on tbl_mst_stock.model_code=tbl_mst_model.model_code"
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- list TotalSparesQtyLoc ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This parameterless overload is separate from the date-range GetOrderDetails above: it
    ''' returns every column of the tbl_mst_ranges rows whose type_code is disDate.
    ''' </summary>
    Public Function GetOrderDetails() As DataSet
        Try
            Dim strSql As String = "select * from tbl_mst_ranges where type_code='disDate'"
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- list TotalSparesQtyLoc ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Deletes every row of tbl_mst_args_user and returns True. A failure is logged and rethrown,
    ''' so False is never returned.
    ''' </summary>
    Public Function ClearTechArgs() As Boolean
        Try
            Dim strSql As String
            strSql = "delete from tbl_mst_args_user"
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return True
        Catch ex As Exception
            Dim objLogHandler As New fccException
            objLogHandler.GetErrorMessage(ex, " :- delete failed ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Inserts one tbl_mst_args_user row in a single batch. The bounce and cs inputs are first
    ''' mapped to a given_value by looking them up in bands in tbl_mst_ranges, then stored with the
    ''' other four inputs. Rows added here remain until ClearTechArgs deletes all of them.
    ''' </summary>
    Public Function FillTechArgs(ByVal sahli As String, ByVal bounce As String, ByVal cs As String, ByVal args As String, ByVal manual As String, ByVal reason As String) As Boolean
        Try
            Dim strSql As String
            ' Band limits are stored at ten times the compared value: with range1 50 and range2 79
            ' the band is 5.0 to 7.9, so a bounce value of "6.2" matches. @bounceVal arrives as
            ' text and is converted for the float comparison, so non-numeric text fails the batch.
            ' If no band matches, @bounce stays NULL and NULL is inserted; with overlapping bands,
            ' TOP 1 without ORDER BY returns whichever row comes first.
            strSql = "declare @bounce as int select TOP 1 @bounce=given_value from tbl_mst_ranges where type_code ='bounce' and (convert(float,range1)/10)<=@bounceVal and (convert(float,range2)/10)>=@bounceVal"
            ' The cs lookup applies the same band rule to the rows whose type_code is 'cs'.
            strSql = strSql & " declare @cs as int  select TOP 1 @cs=given_value from tbl_mst_ranges where type_code ='cs' and (convert(float,range1)/10)<=@csVal and (convert(float,range2)/10)>=@csVal"
            ' The insert comes after both lookups in the same batch, so a conversion failure in
            ' either lookup happens before the insert runs.
            strSql = strSql & " insert into tbl_mst_args_user (sahli_code,Bounce,cs,args,manual,reason) values"
            strSql = strSql & " (@sahli,@bounce,@cs, @args,@manual,@reason)"
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, _
                New SqlParameter("@bounceVal", If(bounce, "")), _
                New SqlParameter("@csVal", If(cs, "")), _
                New SqlParameter("@sahli", If(sahli, "")), _
                New SqlParameter("@args", If(args, "")), _
                New SqlParameter("@manual", If(manual, "")), _
                New SqlParameter("@reason", If(reason, "")))
            Return True
        Catch ex As Exception
            Dim objLogHandler As New fccException
            objLogHandler.GetErrorMessage(ex, " :- insert failed ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs spr_Insert_Update_tbl_mst_stk_level for one stock code and level and returns 0 once the
    ''' call completes. The starting value of -1 is never returned, because a failure is logged and
    ''' rethrown instead.
    ''' </summary>
    Public Function UploadBulletin(ByVal stk As String, ByVal level As String) As Integer
        Dim isUpdated As Integer = -1

        Try
            Dim sqlParams(1) As SqlParameter

            sqlParams(0) = New SqlParameter("@stk", stk)
            sqlParams(1) = New SqlParameter("@level", level)

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString) _
            , CommandType.StoredProcedure, "spr_Insert_Update_tbl_mst_stk_level", sqlParams)

            isUpdated = 0

            Return isUpdated

        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.ErrorNumber = ""
            Dim strMessage As String = "waiting status error"

            objLogHandler.GetErrorMessage(ex, strMessage)
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Looks up the receipt number, receiving location, receipt date and customs info for a set of
    ''' handset serials, newest receipt first. sn is placed directly after IN, so it must be a
    ''' complete parenthesised list of quoted items, such as ('S1','S2'); a bare value is a syntax
    ''' error.
    ''' </summary>
    Public Function FillInfoBySn(ByVal sn As String) As DataSet
        Try
            Dim strSql As String = "select "
            strSql = strSql & " isnull(tbl_str_receipt_hdr.rec_no,'') rec_no,"
            strSql = strSql & " isnull(tbl_mst_location.loc_name,'') loc_name,"
            ' isnull with '' on a datetime column keeps the column's type, so a missing trn_dt
            ' comes back as SQL Server's base date, which is what '' converts to, rather than
            ' blank.
            strSql = strSql & " isnull(tbl_str_receipt_hdr.trn_dt,'') trn_dt,"
            strSql = strSql & " isnull(tbl_gen_warranty.customs_info,'') customs_info,"
            strSql = strSql & " isnull(tbl_gen_warranty.mobile_slno,'') mobile_slno"
            strSql = strSql & " from "
            strSql = strSql & " tbl_str_receipt_hdr"
            strSql = strSql & " inner Join"
            strSql = strSql & " tbl_str_receipt_det on tbl_str_receipt_hdr.rec_no=tbl_str_receipt_det.rec_no"
            strSql = strSql & " inner Join"
            ' Because of the inner joins, a serial needs a receipt detail row, a warranty row and
            ' a known location to appear, and a serial received twice appears once for each
            ' receipt.
            strSql = strSql & " tbl_gen_warranty on  tbl_str_receipt_det.mobile_slno=tbl_gen_warranty.mobile_slno"
            strSql = strSql & " inner Join"
            strSql = strSql & " tbl_mst_location on tbl_str_receipt_hdr.loc_code=tbl_mst_location.loc_code"

            strSql = strSql & " where tbl_gen_warranty.mobile_slno in " & sn
            ' Serial '0' is excluded even when it is listed in sn.
            strSql = strSql & " and tbl_gen_warranty.mobile_slno!='0' "

            strSql = strSql & " order by tbl_str_receipt_hdr.trn_dt desc "
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- insert failed ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists active category-02 parts of models whose brand_code is not '00', each with a display
    ''' code and a "code: description" label, ordered by the raw description.
    ''' </summary>
    Public Function GetSparePart() As DataSet
        Try
            Dim strSql As String = ""

            strSql += " SELECT"
            ' Strips a single leading l or o, in either case, then trims: "L123 " gives "123",
            ' "o45" gives "45", "Lo9" gives "o9", and "X9" is left unchanged. LEN ignores trailing
            ' spaces, and the substring length still covers the whole visible code.
            strSql += " ltrim(rtrim((CASE WHEN LOWER(LEFT(stk_code, 1)) = 'l' OR LOWER(LEFT(stk_code, 1)) = 'o' THEN SUBSTRING(stk_code, 2, LEN(stk_code) - 1) ELSE stk_code END))) AS stk_code, "
            ' The same cleaned code is joined to the description with ': '. A NULL description
            ' makes this column NULL under SQL Server's default concatenation rule, while
            ' stk_desc1 keeps the raw description.
            strSql += " ltrim(rtrim((CASE WHEN LOWER(LEFT(stk_code, 1)) = 'l' OR LOWER(LEFT(stk_code, 1)) = 'o' THEN SUBSTRING(stk_code, 2, LEN(stk_code) - 1) ELSE stk_code END))) +': '+dbo.tbl_mst_stock.stk_desc as stk_desc,"
            strSql += " tbl_mst_stock.stk_desc as stk_desc1"
            strSql += " FROM"
            strSql += " tbl_mst_stock"
            strSql += " inner Join"
            strSql += " tbl_mst_model on tbl_mst_stock.model_code=tbl_mst_model.model_code "
            strSql += " WHERE"
            strSql += " dbo.tbl_mst_stock.cat_code = '02' "
            strSql += " AND dbo.tbl_mst_stock.active = 'Y'"
            strSql += " and brand_code !='00'"
            strSql += " ORDER BY"
            strSql += " tbl_mst_stock.stk_desc"

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return ds
        Catch ex As Exception
            Dim objLogHandler As fccException = New fccException
            objLogHandler.GetErrorMessage(ex, " :- list TotalSparesQtyLoc ")
            Throw ex
        End Try
    End Function

End Class
