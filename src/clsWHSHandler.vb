' Builds and runs SQL Server report queries for stock aging, model-wise sales, sales and offer
' discounts, and sales-representative customer activity. Most methods return a DataSet;
' getSalesCustbetweenDayes returns a single count. Every method finds its connection string the
' same way: the session value "DBConnection" names an appSettings key, and that key's value goes
' to SqlHelper together with either a stored procedure name or SQL text built here from string
' pieces. Text queries pass user values as SqlParameter objects, and BuildInList turns a
' comma-separated code list into numbered parameters for an IN clause. The zone reports share one
' pattern: zone_type picks which hierarchy tables to join and which column @zone_code filters. The
' only instance state is the category string given to the one-argument constructor, which only the
' discount reports read.
Option Strict Off
Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports Security.com.security.arch
Imports System.Web
Imports System.Collections.Generic

''' <summary>
''' Apart from categorySecurity, instances keep no state between calls. Every method reads
''' HttpContext.Current.Session to resolve its connection, so calls must run on a thread with a
''' current web request and an active session. Option Strict Off is what lets several methods below
''' omit an As clause and return Object, and lets a scalar result be assigned to a String without an
''' explicit conversion.
''' </summary>
Public Class clsWHSHandler
    Dim categorySecurity As String

    ''' <summary>
    ''' Use this constructor when the discount reports will be called, since they take their
    ''' category filter only from here and never from a method argument. The value is stored as
    ''' given, with no check for Nothing or empty text.
    ''' </summary>
    Public Sub New(ByVal category As String)
        categorySecurity = category
    End Sub

    ''' <summary>
    ''' Leaves categorySecurity as Nothing. Apart from the four discount report methods, no method
    ''' reads that field, so they behave the same whichever constructor was used.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Runs the stored procedure spr_shw_aging_rep with four inputs: location, the land_days
    ''' threshold, category and brand. When brand_code and cat are omitted they default to the
    ''' string "0", and what the procedure does with that value is decided inside it. userCode and
    ''' rolename are accepted but are not sent to the procedure.
    ''' </summary>
    Public Function getAgingRep(ByVal userCode As String, ByVal rolename As String, ByVal locCode As String, ByVal landDays As String, Optional ByVal brand_code As String = "0", Optional ByVal cat As String = "0") As DataSet
        Try


            ' In VB the array bound is the highest index, so (3) gives four slots, 0 to 3, one for
            ' each parameter assigned below.
            Dim sqlParams(3) As SqlParameter
            Dim am As New AuthorizationManager()
            ' Each name must match a parameter declared by the procedure. Values are sent as
            ' strings, and the server converts them to the procedure's declared types when it
            ' binds them.
            sqlParams(0) = New SqlParameter("@loc_code", locCode)
            sqlParams(1) = New SqlParameter("@land_days", landDays)
            sqlParams(2) = New SqlParameter("@catCode", cat)

            sqlParams(3) = New SqlParameter("@brandCode", brand_code)
            ' The session value is the name of an appSettings entry, not the connection string
            ' itself. If the session has no DBConnection entry, ToString on Nothing throws a
            ' NullReferenceException before any query runs, and the Catch below rethrows it.
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_aging_rep", sqlParams)
        Catch ex As Exception
            ' Passes the caught exception object back to the caller. With Throw ex, the
            ' exception's stack trace restarts at this line.
            Throw ex
        End Try
    End Function
    Public Function getAgingRep2008(ByVal userCode As String, ByVal rolename As String, ByVal locCode As String, ByVal landDays As String, ByVal userType As String) As DataSet
        Try


            ' Three slots, indices 0 to 2, matching the three parameters built below.
            Dim sqlParams(2) As SqlParameter
            Dim am As New AuthorizationManager()
            Dim categoryMasterHandler As New clsCategoryMasterHandler()
            ' Here the condition text travels as a parameter value, so the procedure receives it
            ' as data. getAgingRepByAub instead places the same text directly inside its SQL.
            Dim strCategories As String = categoryMasterHandler.getCategoryConstraintsCond(userType)
            sqlParams(0) = New SqlParameter("@loc_code", locCode)
            sqlParams(1) = New SqlParameter("@land_days", landDays)
            sqlParams(2) = New SqlParameter("@catCode", strCategories)
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_aging_rep", sqlParams)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists rows of tbl_gen_warranty with mobile_type 'SL' at the requested locations whose linked
    ''' purchase invoice header has an aub_date at least landDays days ago. Each row is joined to
    ''' stock (for its cat_code), to the invoice header through customs_info = aub_no, and to the
    ''' location for its name. Each row returns the location name, mobile_slno, trimmed stock and
    ''' model codes, and the day count. userCode and rolename are not used.
    ''' </summary>
    Public Function getAgingRepByAub(ByVal userCode As String, ByVal rolename As String, ByVal locCode As String, ByVal landDays As String, ByVal userType As String) As DataSet
        Try
            Dim sqlParams(2) As System.Data.SqlClient.SqlParameter
            Dim am As New AuthorizationManager()

            Dim categoryMasterHandler As New clsCategoryMasterHandler()
            ' The handler's result is placed verbatim between "IN (" and ")", so it must already
            ' be text that SQL Server accepts as an IN list. An empty result would produce "IN
            ' ()", which fails to parse, so the statement would throw instead of returning no
            ' rows.
            Dim strCategories As String = categoryMasterHandler.getCategoryConstraintsCond(userType)

            ' Collects every parameter of the text command: @land_days first, then the numbered
            ' location parameters that BuildInList appends. Their order in the list does not
            ' affect the result, because SqlClient binds parameters by name.
            Dim queryParams As New List(Of SqlParameter)()
            queryParams.Add(New SqlParameter("@land_days", landDays))

            Dim strSQL As String = ""
            strSQL = strSQL & " SELECT   location.loc_name ,"
            strSQL = strSQL & " mobile.mobile_slno, "
            strSQL = strSQL & " RTRIM(mobile.stk_code  ) AS stk_code, "
            strSQL = strSQL & " RTRIM(mobile.model_code) AS model_code, "

            ' DATEDIFF with DAY counts the day boundaries crossed, not full 24-hour periods. An
            ' aub_date of 23:00 yesterday therefore gives 1 at 01:00 today, and an aub_date
            ' earlier today gives 0.
            strSQL = strSQL & " DATEDIFF(DAY, hdr.aub_date , GETDATE()) AS day_diff"

            strSQL = strSQL & " FROM	tbl_gen_warranty    AS mobile inner join "

            strSQL = strSQL & " tbl_mst_stock       AS stock on (mobile.stk_code = stock.stk_code) inner join "
            ' This is an inner join, so warranty rows whose customs_info has no matching aub_no in
            ' the invoice header table never appear in the report.
            strSQL = strSQL & " tbl_pur_invoice_hdr AS hdr on (mobile.customs_info = hdr.aub_no) inner join "

            strSQL = strSQL & " tbl_mst_location location on (location.loc_code = mobile.loc_code)"

            ' The category condition is the only part of the WHERE clause that is not
            ' parameterised. Its text comes from getCategoryConstraintsCond for userType.
            strSQL = strSQL & " WHERE	stock.cat_code IN (" & strCategories & ")"

            ' BuildInList appends @loc_code0, @loc_code1, ... to queryParams and returns their
            ' names. For example, locCode "'W01','W02'" yields "@loc_code0,@loc_code1" with the
            ' values W01 and W02. An empty or Nothing locCode yields NULL, and "IN ( NULL )"
            ' matches no rows, so the report comes back empty.
            strSQL = strSQL & " AND	mobile.loc_code in ( " & BuildInList(locCode, "@loc_code", queryParams) & " ) "


            strSQL = strSQL & " AND	mobile.mobile_type = 'SL'"
            ' @land_days is sent as text. Because int has higher type precedence, SQL Server
            ' converts it to int for this comparison, so a non-numeric landDays fails when the
            ' query runs. With landDays "30", a row 45 days past its aub_date is kept and a row 29
            ' days past is not.
            strSQL = strSQL & " and     DATEDIFF(DAY, hdr.aub_date, GETDATE()) >= @land_days  "


            ' Sorts by largest day_diff first, so the rows with the oldest aub_date lead the
            ' result.
            strSQL = strSQL & " ORDER BY day_diff DESC "

            ' Passes the parameter list as an array together with the SQL text. The list was built
            ' fresh in this call, so the numbered placeholder names cannot clash with names from
            ' an earlier call.
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, queryParams.ToArray())
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Builds and runs the same SQL text with the same parameters as getAgingRepByAub, so a change
    ''' to the query in one of the two methods has to be made in the other for both to keep
    ''' returning the same rows.
    ''' </summary>
    Public Function getAgingRepByAub2008(ByVal userCode As String, ByVal rolename As String, ByVal locCode As String, ByVal landDays As String, ByVal userType As String) As DataSet
        Try
            Dim sqlParams(2) As System.Data.SqlClient.SqlParameter
            Dim am As New AuthorizationManager()

            Dim categoryMasterHandler As New clsCategoryMasterHandler()
            ' userType selects the category condition. If the handler returns, say, 'C1','C2', the
            ' clause becomes stock.cat_code IN ('C1','C2'); any text that is not a valid IN list
            ' makes the whole statement fail to parse.
            Dim strCategories As String = categoryMasterHandler.getCategoryConstraintsCond(userType)

            Dim queryParams As New List(Of SqlParameter)()
            ' @land_days is added before BuildInList runs, so the parameter list ends up as
            ' @land_days followed by @loc_code0 up to @loc_code(n-1) for n location tokens.
            queryParams.Add(New SqlParameter("@land_days", landDays))

            Dim strSQL As String = ""
            strSQL = strSQL & " SELECT   location.loc_name ,"
            strSQL = strSQL & " mobile.mobile_slno, "
            strSQL = strSQL & " RTRIM(mobile.stk_code  ) AS stk_code, "
            strSQL = strSQL & " RTRIM(mobile.model_code) AS model_code, "

            ' day_diff is computed again in the WHERE clause below, because SQL Server does not
            ' allow a SELECT alias inside WHERE.
            strSQL = strSQL & " DATEDIFF(DAY, hdr.aub_date , GETDATE()) AS day_diff"

            strSQL = strSQL & " FROM	tbl_gen_warranty    AS mobile inner join "

            strSQL = strSQL & " tbl_mst_stock       AS stock on (mobile.stk_code = stock.stk_code) inner join "
            ' Joining on customs_info = aub_no is the only link between a warranty row and its
            ' aub_date; without this join there is no date for the aging test.
            strSQL = strSQL & " tbl_pur_invoice_hdr AS hdr on (mobile.customs_info = hdr.aub_no) inner join "

            strSQL = strSQL & " tbl_mst_location location on (location.loc_code = mobile.loc_code)"

            strSQL = strSQL & " WHERE	stock.cat_code IN (" & strCategories & ")"

            ' With a single unquoted code such as W01, the clause becomes "mobile.loc_code in (
            ' @loc_code0 )" with one parameter.
            strSQL = strSQL & " AND	mobile.loc_code in ( " & BuildInList(locCode, "@loc_code", queryParams) & " ) "


            strSQL = strSQL & " AND	mobile.mobile_type = 'SL'"
            ' Rows exactly landDays days old are included, because the comparison is >=.
            strSQL = strSQL & " and     DATEDIFF(DAY, hdr.aub_date, GETDATE()) >= @land_days  "


            strSQL = strSQL & " ORDER BY day_diff DESC "

            ' Returns the DataSet from SqlHelper unchanged. Any exception reaches the Catch below
            ' and is passed back to the caller.
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, queryParams.ToArray())
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ' Turns a comma separated list of codes (quoted or not) into parameter placeholders.
    Private Shared Function BuildInList(ByVal list As String, ByVal prefix As String, ByVal params As List(Of SqlParameter)) As String
        ' Holds the placeholder names created so far. names.Count also supplies the next suffix,
        ' so names run prefix0, prefix1, ... in input order and restart at 0 on every call. Two
        ' calls with the same prefix against one parameter list would therefore add the same names
        ' twice.
        Dim names As New List(Of String)()
        ' A Nothing list is treated as empty, which leads to the NULL return below rather than an
        ' exception.
        Dim text As String = If(list, "")
        Dim i As Integer = 0
        While i < text.Length
            Dim ch As Char = text(i)
            ' Commas and whitespace between tokens are skipped, so "A, ,B" yields two values, and
            ' empty entries add no parameter.
            If ch = ","c OrElse Char.IsWhiteSpace(ch) Then
                i += 1
                Continue While
            End If
            Dim sb As New System.Text.StringBuilder()
            Dim value As String
            ' A token that starts with a single quote runs to the matching closing quote. Inside
            ' it, a doubled quote stands for one literal quote, so 'AB''C' gives AB'C. Commas and
            ' spaces inside the quotes are kept, and if the closing quote is missing the token
            ' takes the rest of the text.
            If ch = "'"c Then
                i += 1
                While i < text.Length
                    If text(i) = "'"c Then
                        ' Looks one character ahead to tell an escaped quote (skip both characters
                        ' and keep one quote) from the closing quote (skip it and end the token).
                        If i + 1 < text.Length AndAlso text(i + 1) = "'"c Then
                            sb.Append("'"c)
                            i += 2
                            Continue While
                        End If
                        ' Consumes the closing quote. Characters after it, up to the next comma,
                        ' are not discarded; they start a new unquoted token, so 'A'B yields two
                        ' values, A and B.
                        i += 1
                        Exit While
                    End If
                    sb.Append(text(i))
                    i += 1
                End While
                value = sb.ToString()
            Else
                ' An unquoted token ends only at the next comma, so inner spaces stay ("W 01" is
                ' one value) and any quote characters inside it are kept literally.
                While i < text.Length AndAlso text(i) <> ","c
                    sb.Append(text(i))
                    i += 1
                End While
                ' Only unquoted values are trimmed. An entry written as B02 followed by spaces
                ' becomes "B02", while the quoted token 'B02 ' keeps its trailing space.
                value = sb.ToString().Trim()
            End If
            Dim name As String = prefix & names.Count.ToString()
            names.Add(name)
            ' Each value goes in as its own string parameter, so a code that contains a quote or a
            ' comma reaches SQL Server as a single value and needs no further escaping.
            params.Add(New SqlParameter(name, value))
        End While
        ' With no tokens at all (Nothing, empty text, or only commas and spaces), the literal NULL
        ' is returned so the caller's "IN ( ... )" still parses. It matches no rows, because a
        ' comparison with NULL is never true.
        If names.Count = 0 Then
            Return "NULL"
        End If
        ' For example, prefix "@loc_code" with three tokens returns
        ' "@loc_code0,@loc_code1,@loc_code2".
        Return String.Join(",", names.ToArray())
    End Function

    ''' <summary>
    ''' Returns loc_code and loc_name for locations with loc_type2 'V' and active 'Y', sorted by
    ''' name. The statement is fixed text with no parameters, so every call returns the same set for
    ''' a given database.
    ''' </summary>
    Public Function GetSalesRepList() As DataSet
        Try
            'let's define the SQL statement first
            Dim strSQL As String

            strSQL = "SELECT	loc_code,loc_name " _
                     & " FROM tbl_mst_location" _
                     & " WHERE	loc_type2='V'" _
                     & " AND active='Y'" _
                     & " ORDER BY loc_name"

            ' Called without a parameter array, because the statement contains no placeholders.
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)

        Catch ex As Exception
            ' The caught exception is passed back unchanged; nothing is logged or wrapped here.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs spr_Get_Loacations_Sales_ModelWise for the location string strWHSCodes, a date range, a
    ''' category and a brand. The category is cat_code itself unless it equals "ALL", in which case
    ''' the user-type condition from clsCategoryMasterHandler is sent instead. userCode, rolename
    ''' and the AuthorizationManager created below do not affect the parameters sent.
    ''' </summary>
    Public Function LoadSalesModelWise(ByVal userCode As String, ByVal rolename As String, ByVal strWHSCodes As String, ByVal from_date As Date, ByVal to_date As Date, ByVal brand_code As String, ByVal cat_code As String, ByVal userType As String) As DataSet
        Try
            Dim sqlParam(4) As SqlParameter 'to send parameters to the sp gae.
            Dim dsRev As DataSet
            Dim securityManager As New AuthorizationManager()
            Dim categoryMasterHandler As New clsCategoryMasterHandler()

            Dim strCategories As String
            ' A plain string comparison: with the default Option Compare Binary, only the exact
            ' text "ALL" matches, so "all" or "All" would be passed on as a literal category code.
            If (cat_code = "ALL") Then
                strCategories = categoryMasterHandler.getCategoryConstraintsCond(userType)
            Else
                strCategories = cat_code
            End If

            ' strWHSCodes is sent as one string, so any splitting into codes happens inside the
            ' procedure, unlike getAgingRepByAub, which splits its list here.
            sqlParam(0) = New SqlParameter("@strlocCodes", strWHSCodes)
            ' Dates are sent as text in year, month, day order, with any time of day dropped. In a
            ' .NET custom format, "/" stands for the current culture's date separator, so the
            ' exact text depends on the thread culture; a culture whose separator is "-" sends a
            ' form such as yyyy-03-05 instead of yyyy/03/05.
            sqlParam(1) = New SqlParameter("@from_date", from_date.ToString("yyyy/MM/dd"))
            sqlParam(2) = New SqlParameter("@to_date", to_date.ToString("yyyy/MM/dd"))
            sqlParam(3) = New SqlParameter("@catCode", strCategories)
            sqlParam(4) = New SqlParameter("@brand_code", brand_code)
            ' The procedure name is spelled exactly as the database object, so it must be kept
            ' character for character for the call to resolve.
            dsRev = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Loacations_Sales_ModelWise", sqlParam)
            Return dsRev

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes the same inputs, applies the same category rule and calls the same procedure as
    ''' LoadSalesModelWise. For example, cat_code "ALL" sends the handler's condition for userType,
    ''' while cat_code "C1" sends "C1" whatever userType is.
    ''' </summary>
    Public Function LoadSalesModelWise2008(ByVal userCode As String, ByVal rolename As String, ByVal strWHSCodes As String, ByVal from_date As Date, ByVal to_date As Date, ByVal brand_code As String, ByVal cat_code As String, ByVal userType As String) As DataSet
        Try
            Dim sqlParam(4) As SqlParameter 'to send parameters to the sp gae.
            Dim dsRev As DataSet
            Dim securityManager As New AuthorizationManager()
            Dim categoryMasterHandler As New clsCategoryMasterHandler()

            Dim strCategories As String
            ' userType is read only on this branch; for any other cat_code it has no effect on the
            ' request.
            If (cat_code = "ALL") Then
                strCategories = categoryMasterHandler.getCategoryConstraintsCond(userType)
            Else
                strCategories = cat_code
            End If

            sqlParam(0) = New SqlParameter("@strlocCodes", strWHSCodes)
            sqlParam(1) = New SqlParameter("@from_date", from_date.ToString("yyyy/MM/dd"))
            ' to_date loses its time of day in this formatting, so a value of 23:59 on the last
            ' day and one of 00:00 on that day produce the same parameter text.
            sqlParam(2) = New SqlParameter("@to_date", to_date.ToString("yyyy/MM/dd"))
            sqlParam(3) = New SqlParameter("@catCode", strCategories)
            sqlParam(4) = New SqlParameter("@brand_code", brand_code)
            dsRev = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Loacations_Sales_ModelWise", sqlParam)
            Return dsRev

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs spr_Get_Location_SalesDisc_rpt for a location string and a date range. The category
    ''' filter is not an argument: it is the categorySecurity value fixed at construction, so one
    ''' instance reports the same categories on every call. userCode and rolename are not used.
    ''' </summary>
    Public Function LoadSalesDiscRpt(ByVal userCode As String, ByVal rolename As String, ByVal strLocationCodes As String, ByVal from_date As Date, ByVal to_date As Date) As DataSet
        Try

            ' This is Nothing when the object came from the parameterless constructor, and the
            ' @CatCode parameter is then created with a Nothing value.
            Dim strCategories As String = categorySecurity

            Dim sqlParam(3) As SqlParameter 'to send parameters to the sp gae.
            Dim dsRev As DataSet

            ' strLocationCodes is sent as one string, unchanged; this method does not split or
            ' check it.
            sqlParam(0) = New SqlParameter("@strLocCodes", strLocationCodes)
            sqlParam(1) = New SqlParameter("@from_date", from_date.ToString("yyyy/MM/dd"))
            sqlParam(2) = New SqlParameter("@to_date", to_date.ToString("yyyy/MM/dd"))
            sqlParam(3) = New SqlParameter("@CatCode", strCategories)

            ' The four parameters go to spr_Get_Location_SalesDisc_rpt, and its result is returned
            ' unchanged as the method's DataSet.
            dsRev = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Location_SalesDisc_rpt", sqlParam)

            Return dsRev

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Makes the same request as LoadSalesDiscRpt: the same procedure and the same four parameters,
    ''' with the category again taken from categorySecurity rather than from any argument.
    ''' </summary>
    Public Function LoadSalesDiscRpt2008(ByVal userCode As String, ByVal rolename As String, ByVal strLocationCodes As String, ByVal from_date As Date, ByVal to_date As Date) As DataSet
        Try

            Dim strCategories As String = categorySecurity

            Dim sqlParam(3) As SqlParameter 'to send parameters to the sp gae.
            Dim dsRev As DataSet

            sqlParam(0) = New SqlParameter("@strLocCodes", strLocationCodes)
            ' Formatting as yyyy/MM/dd with the current culture's separator gives, for a date in
            ' March on day 5, text of the form yyyy/03/05 when that separator is "/".
            sqlParam(1) = New SqlParameter("@from_date", from_date.ToString("yyyy/MM/dd"))
            sqlParam(2) = New SqlParameter("@to_date", to_date.ToString("yyyy/MM/dd"))
            sqlParam(3) = New SqlParameter("@CatCode", strCategories)

            dsRev = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Location_SalesDisc_rpt", sqlParam)

            Return dsRev

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Has the same shape as LoadSalesDiscRpt but calls spr_Get_Location_OfferDisc_rpt, again with
    ''' the location string, two date strings and the category string stored by the constructor.
    ''' userCode and rolename are not used.
    ''' </summary>
    Public Function LoadOfferDiscRpt(ByVal userCode As String, ByVal rolename As String, ByVal strLocationCodes As String, ByVal from_date As Date, ByVal to_date As Date) As DataSet
        Try

            ' The category value is shared with the sales discount report when both are called on
            ' the same instance, since both read this one field.
            Dim strCategories As String = categorySecurity

            Dim sqlParam(3) As SqlParameter 'to send parameters to the sp gae.
            Dim dsRev As DataSet

            sqlParam(0) = New SqlParameter("@strLocCodes", strLocationCodes)
            sqlParam(1) = New SqlParameter("@from_date", from_date.ToString("yyyy/MM/dd"))
            sqlParam(2) = New SqlParameter("@to_date", to_date.ToString("yyyy/MM/dd"))
            sqlParam(3) = New SqlParameter("@CatCode", strCategories)

            dsRev = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Location_OfferDisc_rpt", sqlParam)

            Return dsRev

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Makes the same calls as LoadOfferDiscRpt, parameter for parameter, and reads the same
    ''' categorySecurity field.
    ''' </summary>
    Public Function LoadOfferDiscRpt2008(ByVal userCode As String, ByVal rolename As String, ByVal strLocationCodes As String, ByVal from_date As Date, ByVal to_date As Date) As DataSet
        Try

            Dim strCategories As String = categorySecurity

            Dim sqlParam(3) As SqlParameter 'to send parameters to the sp gae.
            Dim dsRev As DataSet

            sqlParam(0) = New SqlParameter("@strLocCodes", strLocationCodes)
            sqlParam(1) = New SqlParameter("@from_date", from_date.ToString("yyyy/MM/dd"))
            ' to_date is formatted without a time part, so whatever time it carried is dropped
            ' before the procedure sees it.
            sqlParam(2) = New SqlParameter("@to_date", to_date.ToString("yyyy/MM/dd"))
            sqlParam(3) = New SqlParameter("@CatCode", strCategories)

            dsRev = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Location_OfferDisc_rpt", sqlParam)

            Return dsRev

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Has no As clause, which Option Strict Off allows, so it returns Object holding the DataSet.
    ''' Produces one row per sales user with the summed invoice quantity, summed invoice-line price
    ''' and number of distinct customers invoiced in the date range, alongside the total number of
    ''' customers in that user's regions, both limited to the chosen zone.
    ''' </summary>
    Public Function getSaleRepresantativeRep(ByVal datefrom As String, ByVal dateTo As String, ByVal zone_type As String, ByVal zone_code As String)
        Dim custmSQL As String = ""

        ' These five appSettings values are what zone_type is compared with. A missing setting
        ' makes Get return Nothing, and Equals(Nothing) is False, so that zone kind can never be
        ' chosen. The settings need distinct values: the FROM branches test branch before Cluster
        ' while the WHERE branches test region first, so two equal settings could add tables to
        ' FROM that the chosen WHERE condition never joins, multiplying the rows.
        Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
        Dim branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
        Dim province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
        Dim SalesRep As String = System.Configuration.ConfigurationSettings.AppSettings.Get("SalesRep")
        Dim region As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Region")


        Try
            Dim sqlParams(2) As SqlParameter
            ' Nothing arguments become empty strings rather than null parameters. An empty
            ' @zone_code matches only rows whose code is empty, and empty dates make the BETWEEN
            ' test false for every row, so the result is empty rather than an error.
            sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
            sqlParams(1) = New SqlParameter("@datefrom", If(datefrom, ""))
            sqlParams(2) = New SqlParameter("@dateTo", If(dateTo, ""))

            ' tbl1 aggregates invoice lines per user within the date range. Because it is
            ' inner-joined to tbl2 on user_name, a user with no invoice in the range is missing
            ' from the result even if they have customers.
            custmSQL = "select tbl1.user_name ,sold_items , val, buyers_custm,total_customers from " & _
            "(select   u.user_name as user_name ," & _
            "  sum(invd.qty) as sold_items,sum(invd.price) as val ," & _
            "count(distinct c.custm_code) as buyers_custm"

            ' Comma-separated tables joined by the conditions in the WHERE below. Each invoice
            ' line is credited to the sales rep of the customer's region (r.salesrep_code =
            ' u.user_code), not to whoever created the invoice.
            custmSQL = custmSQL & " from  tbl_mst_user u,tbl_sal_invoice_det as invd , tbl_sal_invoice_hdr invh , tbl_mst_customer c , tbl_mst_region r "

            ' The Branch zone needs the province table to reach p.branch_code, and the Cluster
            ' zone needs province, branch and cluster to reach cl.cluster_code. The other zone
            ' kinds filter on tbl_mst_region columns alone.
            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p  "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b, tbl_mst_cluster cl "

            End If


            ' Line items reach users only through the chain invoice detail, invoice header,
            ' customer, region, so a missing link anywhere drops the line from every total.
            custmSQL = custmSQL & "  where  invd.inv_no=invh.inv_no  and  invh.custm_code=c.custm_code and c.region_code= r.region_code  " & _
            "and   r.salesrep_code= u.user_code"

            ' If zone_type equals none of the settings, no zone condition is added and every zone
            ' is reported. If zone_type is Nothing, Equals throws, and the Catch below wraps that
            ' failure.
            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If

            ' Style 111 turns created_dt into yyyy/mm/dd text, so the test compares strings and
            ' ignores the time of day. @datefrom and @dateTo must use the same zero-padded form:
            ' as text, a month written 3 sorts after month 12, because '3' is greater than '1'.
            ' Both ends are inclusive, so an invoice at 18:00 on the last day is counted.
            custmSQL = custmSQL & " and convert(varchar(15) ,invh.created_dt,111) between @datefrom and @dateTo"

            ' The alias column list renames tbl1's columns; the outer SELECT and join refer to
            ' these names.
            custmSQL = custmSQL & " group by u.user_name  )as tbl1(user_name,sold_items,val,buyers_custm),"


            ' tbl2 counts every customer in each user's regions with no date limit, giving a full
            ' customer count to set beside buyers_custm. Its inner column total_custm is renamed
            ' total_customers by the alias list below.
            custmSQL = custmSQL & " ( select u.user_name as user_name ,count(c.custm_code) as total_custm   from" & _
                                                 " tbl_mst_user u ,tbl_mst_customer c , tbl_mst_region r "

            ' The same zone chain as in tbl1 is repeated so that both derived tables cover the
            ' same zone; changing one without the other would make the two counts describe
            ' different sets of customers.
            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b,  tbl_mst_cluster cl "

            End If

            custmSQL = custmSQL & "  where  c.region_code = r.region_code  and   r.salesrep_code= u.user_code  "

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                      " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                      " cl.cluster_code=@zone_code"
            End If

            ' The two derived tables are matched on user_name alone, so users who share a name
            ' would be matched to each other's rows.
            custmSQL = custmSQL & " group by   u.user_name ) as tbl2(user_name,total_customers)" & _
                       " where tbl1.user_name = tbl2.user_name"
            ' Grouping by every selected column collapses identical rows, and the rows are sorted
            ' by user name.
            custmSQL = custmSQL & " group by  tbl1.user_name ,sold_items , val, buyers_custm,total_customers order by tbl1.user_name"

            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)

            Return ds
        Catch ex As Exception
            ' Any failure in the Try, including a NullReferenceException from a Nothing zone_type
            ' or a missing session entry, is wrapped in an fccException with an empty ErrorNumber
            ' and a fixed message text before being thrown.
            Dim objNewException As New fccException
            objNewException.ErrorNumber = ""
            Dim strMessage As String = " exeption in get SaleRepresantativeRep method at masterBusinessRules.vb"
            objNewException.GetErrorMessage(ex, strMessage)
            Throw objNewException

        End Try

    End Function

    Public Function getSaleRepresantativeRep2008(ByVal datefrom As String, ByVal dateTo As String, ByVal zone_type As String, ByVal zone_code As String)
        Dim custmSQL As String = ""

        Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
        Dim branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
        Dim province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
        Dim SalesRep As String = System.Configuration.ConfigurationSettings.AppSettings.Get("SalesRep")
        Dim region As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Region")

        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
            sqlParams(1) = New SqlParameter("@datefrom", If(datefrom, ""))
            sqlParams(2) = New SqlParameter("@dateTo", If(dateTo, ""))

            ' Worked example: if a user's customers bought invoice lines with qty 2, 1 and 5 in
            ' the range, sold_items is 8. If those lines came from two customers, buyers_custm is
            ' 2, and if the user's regions hold 10 customers, total_customers is 10.
            custmSQL = "select tbl1.user_name ,sold_items , val, buyers_custm,total_customers from " & _
            "(select   u.user_name as user_name ," & _
            "  sum(invd.qty) as sold_items,sum(invd.price) as val ," & _
            "count(distinct c.custm_code) as buyers_custm"

            custmSQL = custmSQL & " from  tbl_mst_user u,tbl_sal_invoice_det as invd , tbl_sal_invoice_hdr invh , tbl_mst_customer c , tbl_mst_region r "

            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p  "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b, tbl_mst_cluster cl "

            End If


            custmSQL = custmSQL & "  where  invd.inv_no=invh.inv_no  and  invh.custm_code=c.custm_code and c.region_code= r.region_code  " & _
            "and   r.salesrep_code= u.user_code"

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                ' With zone_type equal to the Branch setting, each region is tied to its province
                ' and that province's branch must equal @zone_code; tables p and b come from the
                ' FROM branch above.
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If

            ' BETWEEN includes both ends, so with @datefrom equal to @dateTo the report covers
            ' exactly that one day.
            custmSQL = custmSQL & " and convert(varchar(15) ,invh.created_dt,111) between @datefrom and @dateTo"

            custmSQL = custmSQL & " group by u.user_name  )as tbl1(user_name,sold_items,val,buyers_custm),"


            custmSQL = custmSQL & " ( select u.user_name as user_name ,count(c.custm_code) as total_custm   from" & _
                                                 " tbl_mst_user u ,tbl_mst_customer c , tbl_mst_region r "

            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b,  tbl_mst_cluster cl "

            End If

            custmSQL = custmSQL & "  where  c.region_code = r.region_code  and   r.salesrep_code= u.user_code  "

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                      " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                      " cl.cluster_code=@zone_code"
            End If

            custmSQL = custmSQL & " group by   u.user_name ) as tbl2(user_name,total_customers)" & _
                       " where tbl1.user_name = tbl2.user_name"
            ' The outer GROUP BY lists every output column, so it can only remove rows that match
            ' on all of them.
            custmSQL = custmSQL & " group by  tbl1.user_name ,sold_items , val, buyers_custm,total_customers order by tbl1.user_name"


            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
            Return ds
        Catch ex As Exception
            ' The caller receives an fccException instead of the original exception; the message
            ' text is the same fixed string used by the other report methods in this class.
            Dim objNewException As New fccException
            objNewException.ErrorNumber = ""
            Dim strMessage As String = " exeption in get SaleRepresantativeRep method at masterBusinessRules.vb"
            objNewException.GetErrorMessage(ex, strMessage)
            Throw objNewException
        End Try
    End Function
    Public Function AnyVisited(ByVal datefrom As String, ByVal dateTo As String, ByVal zone_type As String, ByVal zone_code As String, ByVal custm_class As String)
        Dim custmSQL As String = ""
        Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
        Dim branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
        Dim province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
        Dim SalesRep As String = System.Configuration.ConfigurationSettings.AppSettings.Get("SalesRep")
        Dim region As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Region")

        Try
            ' Four slots hold the zone code, the two dates and the customer class; all four are
            ' sent as text.
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
            sqlParams(1) = New SqlParameter("@datefrom", If(datefrom, ""))
            sqlParams(2) = New SqlParameter("@dateTo", If(dateTo, ""))
            sqlParams(3) = New SqlParameter("@custm_class", If(custm_class, ""))

            ' MAX runs over the visits in the range for each user and customer: a customer visited
            ' on the 2nd and the 9th of the range shows last_visit_dt on the 9th.
            custmSQL = "select   u.user_name as user_name , c.custm_name , " & _
            "isnull(cclass . class,'Not Specified') class ," & _
            " isnull(gp.gp_desc,'Not Specified') gp_desc ," & _
            " MAX(V.VISIT_DT) AS last_visit_dt  "


            ' Only visits made by the rep of the customer's region are counted, because the WHERE
            ' below requires both u.user_code = v.user_code and r.salesrep_code = u.user_code.
            custmSQL = custmSQL & "  from tbl_mst_user u ,tbl_mst_customer c , tbl_mst_region r , tbl_sal_visit v "

            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p  "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b, tbl_mst_cluster cl "

            End If
            ' The class and group tables are listed here but joined further down with the legacy
            ' outer-join operator.
            custmSQL = custmSQL & "  , tbl_mst_customer_class cclass, tbl_mst_group gp " & _
                                  " where  c.region_code = r.region_code  and   r.salesrep_code= u.user_code  and u.user_code=v.user_code and c.custm_code=v.custm_code"

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and  r.region_code= @zone_code "
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If

            ' Visit dates are compared as yyyy/mm/dd text, the same convention as the invoice date
            ' filters in the other reports.
            custmSQL = custmSQL & " and convert(varchar(15) ,v.visit_dt,111)  between @datefrom and @dateTo"


            ' *= is SQL Server's legacy left outer join: customers with no matching class or group
            ' keep their row with NULLs, which isnull in the SELECT shows as 'Not Specified'. The
            ' database must run at a compatibility level that still accepts *=, or the statement
            ' is rejected. c.custm_class = @custm_class then keeps only the requested class.
            custmSQL = custmSQL & " and c.custm_class *= cclass.clsId and c.cat1 *= gp.gp_code  and c.custm_class = @custm_class "
            ' The grouping includes the class and group texts, so a customer whose cat1 matches
            ' several gp rows produces one row for each distinct gp_desc.
            custmSQL = custmSQL & "  group by user_name,custm_name ,cclass . class ,gp.gp_desc order by user_name , custm_name "

            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
            Return ds
        Catch ex As Exception
            ' Errors are wrapped in fccException with the same fixed message text as the other
            ' report methods, so the message does not identify which report failed.
            Dim objNewException As New fccException
            objNewException.ErrorNumber = ""
            Dim strMessage As String = " exeption in get SaleRepresantativeRep method at masterBusinessRules.vb"
            objNewException.GetErrorMessage(ex, strMessage)
            Throw objNewException

        End Try

    End Function

    ''' <summary>
    ''' Builds the same query with the same parameters as AnyVisited. A Nothing custm_class becomes
    ''' an empty string, which matches only customers whose class value is empty.
    ''' </summary>
    Public Function AnyVisited2008(ByVal datefrom As String, ByVal dateTo As String, ByVal zone_type As String, ByVal zone_code As String, ByVal custm_class As String)
        Dim custmSQL As String = ""
        Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
        Dim branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
        Dim province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
        Dim SalesRep As String = System.Configuration.ConfigurationSettings.AppSettings.Get("SalesRep")
        Dim region As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Region")

        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
            sqlParams(1) = New SqlParameter("@datefrom", If(datefrom, ""))
            sqlParams(2) = New SqlParameter("@dateTo", If(dateTo, ""))
            sqlParams(3) = New SqlParameter("@custm_class", If(custm_class, ""))

            custmSQL = "select   u.user_name as user_name , c.custm_name , " & _
            "isnull(cclass . class,'Not Specified') class ," & _
            " isnull(gp.gp_desc,'Not Specified') gp_desc ," & _
            " MAX(V.VISIT_DT) AS last_visit_dt  "


            custmSQL = custmSQL & "  from tbl_mst_user u ,tbl_mst_customer c , tbl_mst_region r , tbl_sal_visit v "

            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p  "

            ElseIf zone_type.Equals(Cluster) Then
                ' For a Cluster zone the three extra tables let the WHERE walk region to province
                ' to branch to cluster before comparing with @zone_code.
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b, tbl_mst_cluster cl "

            End If
            custmSQL = custmSQL & "  , tbl_mst_customer_class cclass, tbl_mst_group gp " & _
                                  " where  c.region_code = r.region_code  and   r.salesrep_code= u.user_code  and u.user_code=v.user_code and c.custm_code=v.custm_code"

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and  r.region_code= @zone_code "
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If

            custmSQL = custmSQL & " and convert(varchar(15) ,v.visit_dt,111)  between @datefrom and @dateTo"


            ' The class and group lookups are outer joins, while the class filter that follows is
            ' a plain equality on the customer, so the result can never hold customers of other
            ' classes.
            custmSQL = custmSQL & " and c.custm_class *= cclass.clsId and c.cat1 *= gp.gp_code  and c.custm_class = @custm_class "
            custmSQL = custmSQL & "  group by user_name,custm_name ,cclass . class ,gp.gp_desc order by user_name , custm_name "

            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
            Return ds
        Catch ex As Exception
            Dim objNewException As New fccException
            objNewException.ErrorNumber = ""
            Dim strMessage As String = " exeption in get SaleRepresantativeRep method at masterBusinessRules.vb"
            objNewException.GetErrorMessage(ex, strMessage)
            Throw objNewException

        End Try

    End Function


    '-------------------------------------
    Public Function getDailyCustSales(ByVal zone_code As String, ByVal zone_type As String, ByVal dt1 As String, ByVal dt2 As String)
        ' Counts distinct invoiced customers per day, at cluster or branch level. zone_type is
        ' compared with fixed literals (AllClusters, CL, AllBranches, AllClusters&Branches, BR)
        ' rather than with appSettings codes. There is no Try block, so exceptions from a Nothing
        ' zone_type or from the query reach the caller unwrapped. If zone_type matches no literal,
        ' the command text stays a single space, which is what gets executed.
        Dim custmSQL As String = " "

        ' All three parameters are sent with every variant, even the ones whose SQL never mentions
        ' @zone_code; SqlClient accepts named parameters that the text does not use.
        Dim sqlParams(2) As SqlParameter
        sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
        sqlParams(1) = New SqlParameter("@dt1", If(dt1, ""))
        sqlParams(2) = New SqlParameter("@dt2", If(dt2, ""))

        ' One row per cluster per day. COUNT(distinct sh.custm_code) counts a customer once per
        ' day however many invoices they have: customer A with two invoices and B with one on the
        ' same day in one cluster gives count 2.
        If zone_type.Equals("AllClusters") Then
            custmSQL = "SELECT cl.cluster_name as cls_name , " & _
                             " CONVERT(varchar(20), sh.created_dt, 111)as dt, COUNT(distinct sh.custm_code) as count FROM tbl_sal_invoice_hdr as sh, " & _
                             "tbl_mst_customer AS cm, " & _
                             "tbl_mst_region AS rg, " & _
                             "tbl_mst_province AS pr, " & _
                             "tbl_mst_branch AS br, " & _
                             "tbl_mst_cluster AS cl " & _
                             "WHERE " & _
                                 "sh.custm_code = cm.custm_code AND " & _
                                 "cm.region_code = rg.region_code AND " & _
                                 "rg.province_code = pr.province_code AND " & _
                                 "pr.branch_code = br.branch_code AND " & _
                                 "br.cluster_code = cl.cluster_code AND " & _
                                 "(convert(varchar(20),sh.created_dt,111)  BETWEEN @dt1 AND @dt2) " & _
                              " group by cl.cluster_name, CONVERT(varchar(20), sh.created_dt, 111) order by  cl.cluster_name, CONVERT(varchar(20), sh.created_dt, 111)"
        ElseIf zone_type.Equals("CL") Then
            ' A single cluster, by day. This variant has no ORDER BY, so the row order is whatever
            ' SQL Server returns.
            custmSQL = "SELECT cl.cluster_name as cls_name , " & _
                                          " CONVERT(varchar(20), sh.created_dt, 111)as dt, COUNT(distinct sh.custm_code) as count FROM tbl_sal_invoice_hdr as sh, " & _
                                          "tbl_mst_customer AS cm, " & _
                                          "tbl_mst_region AS rg, " & _
                                          "tbl_mst_province AS pr, " & _
                                          "tbl_mst_branch AS br, " & _
                                          "tbl_mst_cluster AS cl " & _
                                          "WHERE" & _
                                              "(sh.custm_code = cm.custm_code) AND " & _
                                              "cm.region_code = rg.region_code AND " & _
                                              "rg.province_code = pr.province_code AND " & _
                                              "pr.branch_code = br.branch_code AND " & _
                                              "br.cluster_code = cl.cluster_code AND " & _
                                              "(convert(varchar(20),sh.created_dt,111)  BETWEEN @dt1 AND @dt2) AND " & _
                                              "cl.cluster_code = @zone_code" & _
                                          " group by cl.cluster_name , CONVERT(varchar(20), sh.created_dt, 111) "

        ElseIf zone_type.Equals("AllBranches") Then
            ' Despite its name, this variant filters on cl.cluster_code = @zone_code: it lists
            ' every branch of one cluster, per day, sorted by cluster, branch and date.
            custmSQL = "SELECT    cl.cluster_name as cls_name , br.branch_name as br_name ," & _
                         " CONVERT(varchar(20), sh.created_dt, 111)as dt, COUNT(distinct sh.custm_code) as count FROM tbl_sal_invoice_hdr as sh, " & _
                         "tbl_mst_customer AS cm, " & _
                         "tbl_mst_region AS rg, " & _
                         "tbl_mst_province AS pr, " & _
                         "tbl_mst_branch AS br, " & _
                         "tbl_mst_cluster AS cl " & _
                         "WHERE   " & _
                             "sh.custm_code = cm.custm_code AND " & _
                             "cm.region_code = rg.region_code AND " & _
                             "rg.province_code = pr.province_code AND " & _
                             "pr.branch_code = br.branch_code AND " & _
                             "br.cluster_code = cl.cluster_code AND " & _
                             "cl.cluster_code = @zone_code AND " & _
                             "convert(varchar(20),sh.created_dt,111)BETWEEN  @dt1  AND @dt2 " & _
                        " group by cl.cluster_name,br.branch_name, CONVERT(varchar(20), sh.created_dt, 111) order by  cl.cluster_name,br.branch_name, CONVERT(varchar(20), sh.created_dt, 111) "
        ElseIf zone_type.Equals("AllClusters&Branches") Then
            ' Groups by cluster and branch names but selects only the branch name, so branches
            ' with the same name in different clusters show as separate rows with the same
            ' br_name.
            custmSQL = "SELECT br.branch_name as br_name," & _
                     " CONVERT(varchar(20), sh.created_dt, 111)as dt, COUNT(distinct sh.custm_code) as count FROM tbl_sal_invoice_hdr as sh, " & _
                     "tbl_mst_customer AS cm, " & _
                     "tbl_mst_region AS rg, " & _
                     "tbl_mst_province AS pr, " & _
                     "tbl_mst_branch AS br, " & _
                     "tbl_mst_cluster AS cl " & _
                     "WHERE" & _
                         "(sh.custm_code = cm.custm_code) AND " & _
                         "cm.region_code = rg.region_code AND " & _
                         "rg.province_code = pr.province_code AND " & _
                         "pr.branch_code = br.branch_code AND " & _
                         "br.cluster_code = cl.cluster_code AND " & _
                         "(convert(varchar(20),sh.created_dt,111)  BETWEEN @dt1  AND @dt2) " & _
                         " group by  cl.cluster_name,br.branch_name,  CONVERT(varchar(20), sh.created_dt, 111)  order by br.branch_name,  CONVERT(varchar(20), sh.created_dt, 111)"
        ElseIf zone_type.Equals("BR") Then
            ' One branch, by day, filtered on br.branch_code = @zone_code.
            custmSQL = "SELECT  br.branch_name as br_name ," & _
                   " CONVERT(varchar(20), sh.created_dt, 111)as dt, COUNT(distinct sh.custm_code) as count FROM tbl_sal_invoice_hdr as sh, " & _
                   "tbl_mst_customer AS cm, " & _
                   "tbl_mst_region AS rg, " & _
                   "tbl_mst_province AS pr, " & _
                   "tbl_mst_branch AS br, " & _
                   "tbl_mst_cluster AS cl " & _
                   "WHERE" & _
                       "(sh.custm_code = cm.custm_code) AND " & _
                       "cm.region_code = rg.region_code AND " & _
                       "rg.province_code = pr.province_code AND " & _
                       "pr.branch_code = br.branch_code AND " & _
                       "br.cluster_code = cl.cluster_code AND " & _
                       "(convert(varchar(20),sh.created_dt,111)  BETWEEN @dt1  AND @dt2) " & _
                   " AND br.branch_code = @zone_code" & _
                    " group by br.branch_name,  CONVERT(varchar(20), sh.created_dt, 111) order by  br.branch_name,  CONVERT(varchar(20), sh.created_dt, 111)"
        End If
        ' Returns Object holding the DataSet, since the function has no As clause.
        Dim dsSales As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
        Return dsSales

    End Function

    ''' <summary>
    ''' Offers the same five variants with the same SQL text as getDailyCustSales. dt1 and dt2 must
    ''' be yyyy/mm/dd strings to compare correctly with the style 111 conversion of created_dt.
    ''' </summary>
    Public Function getDailyCustSales2008(ByVal zone_code As String, ByVal zone_type As String, ByVal dt1 As String, ByVal dt2 As String)
        Dim custmSQL As String = " "

        Dim sqlParams(2) As SqlParameter
        sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
        sqlParams(1) = New SqlParameter("@dt1", If(dt1, ""))
        sqlParams(2) = New SqlParameter("@dt2", If(dt2, ""))

        If zone_type.Equals("AllClusters") Then
            custmSQL = "SELECT cl.cluster_name as cls_name , " & _
                             " CONVERT(varchar(20), sh.created_dt, 111)as dt, COUNT(distinct sh.custm_code) as count FROM tbl_sal_invoice_hdr as sh, " & _
                             "tbl_mst_customer AS cm, " & _
                             "tbl_mst_region AS rg, " & _
                             "tbl_mst_province AS pr, " & _
                             "tbl_mst_branch AS br, " & _
                             "tbl_mst_cluster AS cl " & _
                             "WHERE " & _
                                 "sh.custm_code = cm.custm_code AND " & _
                                 "cm.region_code = rg.region_code AND " & _
                                 "rg.province_code = pr.province_code AND " & _
                                 "pr.branch_code = br.branch_code AND " & _
                                 "br.cluster_code = cl.cluster_code AND " & _
                                 "(convert(varchar(20),sh.created_dt,111)  BETWEEN @dt1 AND @dt2) " & _
                              " group by cl.cluster_name, CONVERT(varchar(20), sh.created_dt, 111) order by  cl.cluster_name, CONVERT(varchar(20), sh.created_dt, 111)"
        ElseIf zone_type.Equals("CL") Then
            custmSQL = "SELECT cl.cluster_name as cls_name , " & _
                                          " CONVERT(varchar(20), sh.created_dt, 111)as dt, COUNT(distinct sh.custm_code) as count FROM tbl_sal_invoice_hdr as sh, " & _
                                          "tbl_mst_customer AS cm, " & _
                                          "tbl_mst_region AS rg, " & _
                                          "tbl_mst_province AS pr, " & _
                                          "tbl_mst_branch AS br, " & _
                                          "tbl_mst_cluster AS cl " & _
                                          "WHERE" & _
                                              "(sh.custm_code = cm.custm_code) AND " & _
                                              "cm.region_code = rg.region_code AND " & _
                                              "rg.province_code = pr.province_code AND " & _
                                              "pr.branch_code = br.branch_code AND " & _
                                              "br.cluster_code = cl.cluster_code AND " & _
                                              "(convert(varchar(20),sh.created_dt,111)  BETWEEN @dt1 AND @dt2) AND " & _
                                              "cl.cluster_code = @zone_code" & _
                                          " group by cl.cluster_name , CONVERT(varchar(20), sh.created_dt, 111) "

        ElseIf zone_type.Equals("AllBranches") Then
            ' Example: with @zone_code C1, a two-day range and branches B1 and B2 in C1, there are
            ' at most four rows, one for each branch and day, and a branch-day with no invoices
            ' produces no row.
            custmSQL = "SELECT    cl.cluster_name as cls_name , br.branch_name as br_name ," & _
                         " CONVERT(varchar(20), sh.created_dt, 111)as dt, COUNT(distinct sh.custm_code) as count FROM tbl_sal_invoice_hdr as sh, " & _
                         "tbl_mst_customer AS cm, " & _
                         "tbl_mst_region AS rg, " & _
                         "tbl_mst_province AS pr, " & _
                         "tbl_mst_branch AS br, " & _
                         "tbl_mst_cluster AS cl " & _
                         "WHERE   " & _
                             "sh.custm_code = cm.custm_code AND " & _
                             "cm.region_code = rg.region_code AND " & _
                             "rg.province_code = pr.province_code AND " & _
                             "pr.branch_code = br.branch_code AND " & _
                             "br.cluster_code = cl.cluster_code AND " & _
                             "cl.cluster_code = @zone_code AND " & _
                             "convert(varchar(20),sh.created_dt,111)BETWEEN  @dt1  AND @dt2 " & _
                        " group by cl.cluster_name,br.branch_name, CONVERT(varchar(20), sh.created_dt, 111) order by  cl.cluster_name,br.branch_name, CONVERT(varchar(20), sh.created_dt, 111) "
        ElseIf zone_type.Equals("AllClusters&Branches") Then
            custmSQL = "SELECT br.branch_name as br_name," & _
                     " CONVERT(varchar(20), sh.created_dt, 111)as dt, COUNT(distinct sh.custm_code) as count FROM tbl_sal_invoice_hdr as sh, " & _
                     "tbl_mst_customer AS cm, " & _
                     "tbl_mst_region AS rg, " & _
                     "tbl_mst_province AS pr, " & _
                     "tbl_mst_branch AS br, " & _
                     "tbl_mst_cluster AS cl " & _
                     "WHERE" & _
                         "(sh.custm_code = cm.custm_code) AND " & _
                         "cm.region_code = rg.region_code AND " & _
                         "rg.province_code = pr.province_code AND " & _
                         "pr.branch_code = br.branch_code AND " & _
                         "br.cluster_code = cl.cluster_code AND " & _
                         "(convert(varchar(20),sh.created_dt,111)  BETWEEN @dt1  AND @dt2) " & _
                         " group by  cl.cluster_name,br.branch_name,  CONVERT(varchar(20), sh.created_dt, 111)  order by br.branch_name,  CONVERT(varchar(20), sh.created_dt, 111)"
        ElseIf zone_type.Equals("BR") Then
            custmSQL = "SELECT  br.branch_name as br_name ," & _
                   " CONVERT(varchar(20), sh.created_dt, 111)as dt, COUNT(distinct sh.custm_code) as count FROM tbl_sal_invoice_hdr as sh, " & _
                   "tbl_mst_customer AS cm, " & _
                   "tbl_mst_region AS rg, " & _
                   "tbl_mst_province AS pr, " & _
                   "tbl_mst_branch AS br, " & _
                   "tbl_mst_cluster AS cl " & _
                   "WHERE" & _
                       "(sh.custm_code = cm.custm_code) AND " & _
                       "cm.region_code = rg.region_code AND " & _
                       "rg.province_code = pr.province_code AND " & _
                       "pr.branch_code = br.branch_code AND " & _
                       "br.cluster_code = cl.cluster_code AND " & _
                       "(convert(varchar(20),sh.created_dt,111)  BETWEEN @dt1  AND @dt2) " & _
                   " AND br.branch_code = @zone_code" & _
                    " group by br.branch_name,  CONVERT(varchar(20), sh.created_dt, 111) order by  br.branch_name,  CONVERT(varchar(20), sh.created_dt, 111)"
        End If
        ' The same connection lookup as every other method; a missing session entry fails here
        ' with a NullReferenceException that is not caught.
        Dim dsSales As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
        Return dsSales

    End Function

    ''' <summary>
    ''' Returns one count of distinct customers invoiced in the range for the same five zone_type
    ''' literals, reaching a zone through nested IN subqueries from customer to region, province,
    ''' branch and cluster. Distinctness spans the whole range, so the result differs from adding up
    ''' daily counts: A invoiced on days 1 and 2 and B on day 2 give daily counts 1 and 2 (sum 3)
    ''' but 2 here.
    ''' </summary>
    Public Function getSalesCustbetweenDayes(ByVal zone_code As String, ByVal zone_type As String, ByVal dt1 As String, ByVal dt2 As String)
        Dim custmSQL As String = " "

        Dim sqlParams(2) As SqlParameter
        sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
        sqlParams(1) = New SqlParameter("@dt1", If(dt1, ""))
        sqlParams(2) = New SqlParameter("@dt2", If(dt2, ""))

        ' A customer counts only if its region chain reaches an existing cluster row; customers
        ' whose region, province or branch has no match are left out.
        If zone_type.Equals("AllClusters") Then
            custmSQL = "SELECT COUNT(distinct sh.custm_code)as count FROM tbl_sal_invoice_hdr as sh WHERE " & _
                              " (convert(varchar(20),sh.created_dt,111) between @dt1 and @dt2)" & _
                              " AND sh.custm_code in " & _
                               "(select custm_code from tbl_mst_customer where region_code in " & _
                               "(select region_code from tbl_mst_region where province_code in " & _
                               "(select province_code from tbl_mst_province where branch_code in " & _
                               "(select branch_code from tbl_mst_branch where cluster_code in " & _
                               "(select cluster_code from tbl_mst_cluster )))))"

        ElseIf zone_type.Equals("CL") Then
            ' CL is the same chain as above with the innermost subquery limited to cluster_code =
            ' @zone_code.
            custmSQL = "SELECT COUNT(distinct sh.custm_code)as count FROM tbl_sal_invoice_hdr as sh WHERE " & _
                              " (convert(varchar(20),sh.created_dt,111) between @dt1 and @dt2)" & _
                              " AND sh.custm_code in " & _
                               "(select custm_code from tbl_mst_customer where region_code in " & _
                               "(select region_code from tbl_mst_region where province_code in " & _
                               "(select province_code from tbl_mst_province where branch_code in " & _
                               "(select branch_code from tbl_mst_branch where cluster_code in " & _
                               "(select cluster_code from tbl_mst_cluster where cluster_code= @zone_code)))))"


        ElseIf zone_type.Equals("AllBranches") Then
            ' The branch subquery tests cluster_code = @zone_code, so AllBranches counts customers
            ' under every branch of one cluster, which matches the AllBranches variant of
            ' getDailyCustSales.
            custmSQL = "SELECT COUNT(distinct custm_code)as count FROM tbl_sal_invoice_hdr as sh WHERE " & _
                       " (convert(varchar(20),sh.created_dt,111) between @dt1 and @dt2)" & _
                       " AND sh.custm_code in " & _
                        "(select custm_code from tbl_mst_customer where region_code in " & _
                        "(select region_code from tbl_mst_region where province_code in " & _
                        "(select province_code from tbl_mst_province where branch_code in " & _
                        " (select branch_code from tbl_mst_branch where cluster_code =@zone_code ))))"
        ElseIf zone_type.Equals("AllClusters&Branches") Then
            ' The chain stops at the branch table, so customers need a valid branch but not a
            ' valid cluster.
            custmSQL = "SELECT COUNT(distinct custm_code)as count FROM tbl_sal_invoice_hdr as sh WHERE " & _
                         " (convert(varchar(20),sh.created_dt,111) between @dt1 and @dt2)" & _
                         " AND sh.custm_code in " & _
                          "(select custm_code from tbl_mst_customer where region_code in " & _
                          "(select region_code from tbl_mst_region where province_code in " & _
                          "(select province_code from tbl_mst_province where branch_code in " & _
                          " (select branch_code from tbl_mst_branch ))))"
        ElseIf zone_type.Equals("BR") Then
            ' For a single branch, the chain ends at the province's branch_code, so the branch
            ' table itself is not consulted.
            custmSQL = "SELECT COUNT(distinct custm_code)as count FROM tbl_sal_invoice_hdr as sh WHERE " & _
                         " (convert(varchar(20),sh.created_dt,111) between @dt1 and @dt2)" & _
                         " AND sh.custm_code in " & _
                          "(select custm_code from tbl_mst_customer where region_code in " & _
                          "(select region_code from tbl_mst_region where province_code in " & _
                          "(select province_code from tbl_mst_province where branch_code =@zone_code)))"
        End If
        ' ExecuteScalar returns Object, and Option Strict Off lets it convert to String
        ' implicitly. COUNT without GROUP BY always returns one row, so no matches gives "0". The
        ' function itself has no As clause and hands the string back as Object.
        Dim count As String = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
        Return count

    End Function
    '--------- report -sold_not_visited -------------------
    Public Function Sold_Not_Visited_Rep(ByVal datefrom As String, ByVal dateTo As String, ByVal zone_type As String, ByVal zone_code As String, ByVal custm_class As String)
        ' Lists customers of class @custm_class invoiced within the range whose code is not among
        ' the customers the region rep visited in the same range and zone. Each row shows the rep,
        ' class, group, the latest invoice date in the range and a latest visit date. The SQL
        ' string is extended step by step below, and the pieces only parse when appended in
        ' exactly this order.
        Dim custmSQL As String = ""

        Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
        Dim branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
        Dim province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
        Dim SalesRep As String = System.Configuration.ConfigurationSettings.AppSettings.Get("SalesRep")
        Dim region As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Region")

        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
            sqlParams(1) = New SqlParameter("@datefrom", If(datefrom, ""))
            sqlParams(2) = New SqlParameter("@dateTo", If(dateTo, ""))
            sqlParams(3) = New SqlParameter("@custm_class", If(custm_class, ""))

            custmSQL = "select u.user_name as user_name ,c.custm_name ," & _
                                       "isnull(cclass.class,'Not Specified') class ," & _
                                       "isnull(gp.gp_desc,'Not Specified') gp_desc," & _
                                       "max(invh.created_dt)as last_sold_dt, max(visit.visit_dt) as last_visit_dt  "
            ' tbl_sal_visit appears in the outer query as visit, separate from the subquery's v,
            ' only to supply last_visit_dt.
            custmSQL = custmSQL & " from    tbl_mst_user u, tbl_sal_invoice_hdr invh , tbl_mst_customer c ,tbl_mst_region r ,  tbl_sal_visit visit"

            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p  "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b, tbl_mst_cluster cl "

            End If
            ' The group and class tables are joined further down with legacy outer-join operators.
            custmSQL = custmSQL & " ,tbl_mst_group gp ,tbl_mst_customer_class cclass" & _
                                  "   where  invh.custm_code=c.custm_code    and   c.region_code= r.region_code  and   r.salesrep_code= u.user_code"

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"

            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If


            ' Date window for the outer query, so last_sold_dt is the latest invoice inside the
            ' range.
            custmSQL = custmSQL & " and convert(varchar(15) ,invh.created_dt,111)  between @datefrom and @dateTo"

            ' The NOT IN subquery declares u, c and r again under the same aliases. Inside it they
            ' refer to its own tables, so the subquery is not correlated and returns one fixed set
            ' of visited customer codes.
            custmSQL = custmSQL & " and c.custm_code not in " & _
                          " (select c.custm_code " & _
                          "  from tbl_mst_user u ,tbl_mst_customer c , tbl_mst_region r , tbl_sal_visit v"

            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b,  tbl_mst_cluster cl "

            End If
            ' Only visits made by the customer's region rep count here, through u.user_code =
            ' v.user_code.
            custmSQL = custmSQL & "  where   c.region_code = r.region_code     and   r.salesrep_code= u.user_code    and u.user_code=v.user_code    and c.custm_code=v.custm_code  "

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If
            ' The closing parenthesis ends the NOT IN subquery; conditions appended after it apply
            ' to the outer query again.
            custmSQL = custmSQL & "  and   convert(varchar(15) ,v.visit_dt,111) between  @datefrom and @dateTo)"


            ' =* is the legacy right outer join: customer and user rows are kept even when no
            ' visit row matches. These visits carry no date filter, so last_visit_dt reflects
            ' visits at any date, or is NULL when there are none.
            custmSQL = custmSQL & "  and   visit.custm_code=* c.custm_code  and   visit.user_code =* u.user_code "
            ' gp.gp_code_def = 'cust' is tested on the outer-joined group table, and c.custm_class
            ' = @custm_class keeps only the requested class.
            custmSQL = custmSQL & "  and   c.custm_class *= cclass.clsId and   c.cat1 *= gp.gp_code and gp.gp_code_def = 'cust' and c.custm_class = @custm_class "


            ' Grouping per user, customer, class and group text gives one row per customer and
            ' group text, with both max() values taken over that group.
            custmSQL = custmSQL & " group by user_name,custm_name ,cclass.class , gp.gp_desc order by user_name ,custm_name "
            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
            Return ds
        Catch ex As Exception
            ' Wrapped in fccException with the shared fixed message, as in the other zone reports.
            Dim objNewException As New fccException
            objNewException.ErrorNumber = ""
            Dim strMessage As String = " exeption in get SaleRepresantativeRep method at masterBusinessRules.vb"
            objNewException.GetErrorMessage(ex, strMessage)
            Throw objNewException

        End Try

    End Function

    ''' <summary>
    ''' Builds the same SQL with the same parameters as Sold_Not_Visited_Rep. Example: a customer of
    ''' the requested class invoiced on day 3 of the range and not visited by the rep in the range
    ''' appears with last_sold_dt on day 3; if the rep visited that customer on day 4 of the range,
    ''' the customer is excluded.
    ''' </summary>
    Public Function Sold_Not_Visited_Rep2008(ByVal datefrom As String, ByVal dateTo As String, ByVal zone_type As String, ByVal zone_code As String, ByVal custm_class As String)
        Dim custmSQL As String = ""

        Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
        Dim branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
        Dim province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
        Dim SalesRep As String = System.Configuration.ConfigurationSettings.AppSettings.Get("SalesRep")
        Dim region As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Region")

        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
            sqlParams(1) = New SqlParameter("@datefrom", If(datefrom, ""))
            sqlParams(2) = New SqlParameter("@dateTo", If(dateTo, ""))
            sqlParams(3) = New SqlParameter("@custm_class", If(custm_class, ""))

            custmSQL = "select u.user_name as user_name ,c.custm_name ," & _
                                      "isnull(cclass.class,'Not Specified') class ," & _
                                      "isnull(gp.gp_desc,'Not Specified') gp_desc," & _
                                      "max(invh.created_dt)as last_sold_dt, max(visit.visit_dt) as last_visit_dt  "

            custmSQL = custmSQL & " from    tbl_mst_user u, tbl_sal_invoice_hdr invh , tbl_mst_customer c ,tbl_mst_region r ,  tbl_sal_visit visit"

            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p  "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b, tbl_mst_cluster cl "

            End If
            custmSQL = custmSQL & " ,tbl_mst_group gp ,tbl_mst_customer_class cclass" & _
                                  "   where  invh.custm_code=c.custm_code    and   c.region_code= r.region_code  and   r.salesrep_code= u.user_code"

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"

            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If


            ' Invoices outside the range neither qualify a customer nor affect last_sold_dt.
            custmSQL = custmSQL & " and convert(varchar(15) ,invh.created_dt,111)  between @datefrom and @dateTo"

            custmSQL = custmSQL & " and c.custm_code not in " & _
                          " (select c.custm_code " & _
                          "  from tbl_mst_user u ,tbl_mst_customer c , tbl_mst_region r , tbl_sal_visit v"

            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b,  tbl_mst_cluster cl "

            End If
            custmSQL = custmSQL & "  where   c.region_code = r.region_code     and   r.salesrep_code= u.user_code    and u.user_code=v.user_code    and c.custm_code=v.custm_code  "

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If
            ' The subquery's visit window uses the same two parameters as the outer invoice
            ' window, so both sides always describe the same period.
            custmSQL = custmSQL & "  and   convert(varchar(15) ,v.visit_dt,111) between  @datefrom and @dateTo)"


            custmSQL = custmSQL & "  and   visit.custm_code=* c.custm_code  and   visit.user_code =* u.user_code "
            custmSQL = custmSQL & "  and   c.custm_class *= cclass.clsId and   c.cat1 *= gp.gp_code and gp.gp_code_def = 'cust' and c.custm_class = @custm_class "


            custmSQL = custmSQL & " group by user_name,custm_name ,cclass.class , gp.gp_desc order by user_name ,custm_name "
            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
            Return ds
        Catch ex As Exception
            Dim objNewException As New fccException
            objNewException.ErrorNumber = ""
            Dim strMessage As String = " exeption in get SaleRepresantativeRep method at masterBusinessRules.vb"
            objNewException.GetErrorMessage(ex, strMessage)
            Throw objNewException

        End Try

    End Function
    '----------------------Visited_Not_Sold---------------
    Public Function Visited_Not_Sold_Rep(ByVal datefrom As String, ByVal dateTo As String, ByVal zone_type As String, ByVal zone_code As String, ByVal custm_class As String)
        ' Lists customers of class @custm_class whom the region rep visited within the range and
        ' who had no invoice in the range within the zone. Each row shows the rep, class, group,
        ' the latest visit date in the range and a last-sold date. It returns Object, as the
        ' function has no As clause.
        Dim custmSQL As String = ""

        Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
        Dim branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
        Dim province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
        Dim SalesRep As String = System.Configuration.ConfigurationSettings.AppSettings.Get("SalesRep")
        Dim region As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Region")


        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
            sqlParams(1) = New SqlParameter("@datefrom", If(datefrom, ""))
            sqlParams(2) = New SqlParameter("@dateTo", If(dateTo, ""))
            sqlParams(3) = New SqlParameter("@custm_class", If(custm_class, ""))

            custmSQL = "select   u.user_name as user_name , c.custm_name ," & _
            "isnull(cclass . class,'Not Specified') class ," & _
            " isnull(gp.gp_desc,'Not Specified') gp_desc ," & _
            "MAX(V.VISIT_DT) AS last_visit_dt ," & _
                   "max(hdr.created_dt)as last_sold_dt  "

            ' hdr is the outer query's invoice table and serves only last_sold_dt; the subquery's
            ' invh is the table that decides exclusion.
            custmSQL = custmSQL & "  from tbl_mst_user u ,tbl_mst_customer c , tbl_mst_region r , tbl_sal_visit v ,tbl_sal_invoice_hdr hdr  "

            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p  "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b, tbl_mst_cluster cl "

            End If

            ' The visit join requires the visiting user to be the region's rep, as in AnyVisited.
            custmSQL = custmSQL & " , tbl_mst_customer_class cclass, tbl_mst_group gp" & _
                                  " where  c.region_code = r.region_code  and   r.salesrep_code= u.user_code  and u.user_code=v.user_code and c.custm_code=v.custm_code"


            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"

            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If
            ' Visit window for the outer query, so last_visit_dt is the latest visit within the
            ' range.
            custmSQL = custmSQL & " and convert(varchar(15) ,v.visit_dt,111)  between @datefrom and @dateTo"


            ' Excludes any customer invoiced in the range within the zone. Unlike the visit side,
            ' the invoice subquery does not require invh.user_code to match the rep.
            custmSQL = custmSQL & " and c.custm_code not in "

            custmSQL = custmSQL & " (select c.custm_code "

            custmSQL = custmSQL & "  from tbl_mst_user u,    tbl_sal_invoice_hdr invh ,  tbl_mst_customer c ,  tbl_mst_region r "
            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b,  tbl_mst_cluster cl "

            End If

            custmSQL = custmSQL & "  where    invh.custm_code=c.custm_code    and   c.region_code= r.region_code   and   r.salesrep_code= u.user_code "

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"

            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If

            ' The closing parenthesis ends the subquery.
            custmSQL = custmSQL & "  and   convert(varchar(15) ,invh.created_dt,111) between @datefrom and @dateTo )  "
            ' hdr =* keeps customers with no invoice by that user. The max over hdr has no date
            ' limit, so last_sold_dt may be NULL or any date.
            custmSQL = custmSQL & "  and   hdr.custm_code =* c.custm_code and   hdr.user_code =* u.user_code"


            ' Unlike Sold_Not_Visited_Rep, no gp_code_def condition is applied to the group table
            ' here.
            custmSQL = custmSQL & " and c.custm_class *= cclass.clsId and c.cat1 *= gp.gp_code and c.custm_class = @custm_class "


            custmSQL = custmSQL & "  group by user_name,custm_name ,cclass . class ,gp.gp_desc  order by user_name , custm_name "

            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
            Return ds
        Catch ex As Exception
            Dim objNewException As New fccException
            objNewException.ErrorNumber = ""
            Dim strMessage As String = " exeption in get SaleRepresantativeRep method at masterBusinessRules.vb"
            objNewException.GetErrorMessage(ex, strMessage)
            Throw objNewException

        End Try

    End Function

    ''' <summary>
    ''' Builds the same query as Visited_Not_Sold_Rep. Example: a customer visited on days 2 and 6
    ''' of the range with no invoice in the range appears once with last_visit_dt on day 6, and any
    ''' invoice for that customer in the range within the zone removes it.
    ''' </summary>
    Public Function Visited_Not_Sold_Rep2008(ByVal datefrom As String, ByVal dateTo As String, ByVal zone_type As String, ByVal zone_code As String, ByVal custm_class As String)
        Dim custmSQL As String = ""

        Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
        Dim branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
        Dim province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
        Dim SalesRep As String = System.Configuration.ConfigurationSettings.AppSettings.Get("SalesRep")
        Dim region As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Region")


        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
            sqlParams(1) = New SqlParameter("@datefrom", If(datefrom, ""))
            sqlParams(2) = New SqlParameter("@dateTo", If(dateTo, ""))
            sqlParams(3) = New SqlParameter("@custm_class", If(custm_class, ""))

            custmSQL = "select   u.user_name as user_name , c.custm_name ," & _
            "isnull(cclass . class,'Not Specified') class ," & _
            " isnull(gp.gp_desc,'Not Specified') gp_desc ," & _
            "MAX(V.VISIT_DT) AS last_visit_dt ," & _
                   "max(hdr.created_dt)as last_sold_dt  "

            custmSQL = custmSQL & "  from tbl_mst_user u ,tbl_mst_customer c , tbl_mst_region r , tbl_sal_visit v ,tbl_sal_invoice_hdr hdr  "

            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p  "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b, tbl_mst_cluster cl "

            End If

            custmSQL = custmSQL & " , tbl_mst_customer_class cclass, tbl_mst_group gp" & _
                                  " where  c.region_code = r.region_code  and   r.salesrep_code= u.user_code  and u.user_code=v.user_code and c.custm_code=v.custm_code"


            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"

            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If
            custmSQL = custmSQL & " and convert(varchar(15) ,v.visit_dt,111)  between @datefrom and @dateTo"


            custmSQL = custmSQL & " and c.custm_code not in "

            custmSQL = custmSQL & " (select c.custm_code "

            custmSQL = custmSQL & "  from tbl_mst_user u,    tbl_sal_invoice_hdr invh ,  tbl_mst_customer c ,  tbl_mst_region r "
            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p "

            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b,  tbl_mst_cluster cl "

            End If

            custmSQL = custmSQL & "  where    invh.custm_code=c.custm_code    and   c.region_code= r.region_code   and   r.salesrep_code= u.user_code "

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"

            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If

            ' Invoice dates are compared as yyyy/mm/dd text, the same form as the visit test in
            ' the outer query.
            custmSQL = custmSQL & "  and   convert(varchar(15) ,invh.created_dt,111) between @datefrom and @dateTo )  "
            custmSQL = custmSQL & "  and   hdr.custm_code =* c.custm_code and   hdr.user_code =* u.user_code"


            custmSQL = custmSQL & " and c.custm_class *= cclass.clsId and c.cat1 *= gp.gp_code and c.custm_class = @custm_class "


            custmSQL = custmSQL & "  group by user_name,custm_name ,cclass . class ,gp.gp_desc  order by user_name , custm_name "

            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
            Return ds
        Catch ex As Exception
            ' As in the other zone reports, failures surface as fccException with an empty
            ' ErrorNumber.
            Dim objNewException As New fccException
            objNewException.ErrorNumber = ""
            Dim strMessage As String = " exeption in get SaleRepresantativeRep method at masterBusinessRules.vb"
            objNewException.GetErrorMessage(ex, strMessage)
            Throw objNewException

        End Try

    End Function
    'not visited customers report


    Public Function NotVisited(ByVal datefrom As String, ByVal dateTo As String, ByVal zone_type As String, ByVal zone_code As String, ByVal custm_class As String)
        ' Lists customers of class @custm_class, with their rep and class name, who had no visit
        ' in the date range within the chosen zone. Unlike the other visit reports, the subquery
        ' counts a visit by any user (only c.custm_code = v.custm_code), and no date columns are
        ' returned.
        Dim custmSQL As String = ""

        Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
        Dim branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
        Dim province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
        Dim SalesRep As String = System.Configuration.ConfigurationSettings.AppSettings.Get("SalesRep")
        Dim region As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Region")
        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
            sqlParams(1) = New SqlParameter("@datefrom", If(datefrom, ""))
            sqlParams(2) = New SqlParameter("@dateTo", If(dateTo, ""))
            sqlParams(3) = New SqlParameter("@custm_class", If(custm_class, ""))

            custmSQL = " select u.user_name as user_name ,c.custm_name ,isnull(cclass . class,'Not Specified') class "
            ' cclass is inner-joined through c.custm_class = cclass.clsId further down, so
            ' customers whose class has no row in the class table are dropped.
            custmSQL = custmSQL & "  from tbl_mst_customer c ,tbl_mst_region r ,tbl_mst_user u ,tbl_mst_customer_class cclass "
            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p  "
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b, tbl_mst_cluster cl "
            End If
            ' The class filter is applied first, and the NOT IN subquery then removes every
            ' customer with any visit in the range.
            custmSQL = custmSQL & " where c.custm_class =  @custm_class  and c.custm_code not in (select c.custm_code "

            custmSQL = custmSQL & "  from tbl_mst_user u ,tbl_mst_customer c , tbl_mst_region r , tbl_sal_visit v"
            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p "
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b,  tbl_mst_cluster cl "
            End If
            ' There is no v.user_code condition, so a visit by any user to the customer removes it
            ' from the report.
            custmSQL = custmSQL & "  where c.region_code = r.region_code and r.salesrep_code= u.user_code and c.custm_code=v.custm_code  "

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If

            ' The closing parenthesis ends the subquery; the zone chain that follows is applied a
            ' second time, now to the outer query's r, p, b and cl.
            custmSQL = custmSQL & "  and   convert(varchar(15) ,v.visit_dt,111) between  @datefrom and @dateTo) "

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If

            ' These joins tie the outer customer to its region and rep; without them the outer
            ' tables would form a cross product.
            custmSQL = custmSQL & "  and c.region_code= r.region_code  and   r.salesrep_code= u.user_code"
            custmSQL = custmSQL & "  and c.custm_class = cclass.clsId /*and vc.custm_code is null and c.custm_class = @custm_class */"
            ' Grouped by user, customer and class name, giving one row per customer, sorted by
            ' user and then customer.
            custmSQL = custmSQL & " group by user_name,custm_name ,cclass . class order by user_name ,custm_name "

            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
            Return ds
        Catch ex As Exception
            Dim objNewException As New fccException
            objNewException.ErrorNumber = ""
            Dim strMessage As String = " exeption in get SaleRepresantativeRep method at masterBusinessRules.vb"
            objNewException.GetErrorMessage(ex, strMessage)
            Throw objNewException

        End Try
    End Function

    ''' <summary>
    ''' Builds the same query as NotVisited. Example: with a range covering days 1 to 7, a class
    ''' member visited only on day 9 is listed, while one visited on day 5 by any user is not.
    ''' </summary>
    Public Function NotVisited2008(ByVal datefrom As String, ByVal dateTo As String, ByVal zone_type As String, ByVal zone_code As String, ByVal custm_class As String)
        Dim custmSQL As String = ""

        Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
        Dim branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
        Dim province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
        Dim SalesRep As String = System.Configuration.ConfigurationSettings.AppSettings.Get("SalesRep")
        Dim region As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Region")
        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@zone_code", If(zone_code, ""))
            sqlParams(1) = New SqlParameter("@datefrom", If(datefrom, ""))
            sqlParams(2) = New SqlParameter("@dateTo", If(dateTo, ""))
            sqlParams(3) = New SqlParameter("@custm_class", If(custm_class, ""))

            custmSQL = " select u.user_name as user_name ,c.custm_name ,isnull(cclass . class,'Not Specified') class "
            custmSQL = custmSQL & "  from tbl_mst_customer c ,tbl_mst_region r ,tbl_mst_user u ,tbl_mst_customer_class cclass "
            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p  "
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b, tbl_mst_cluster cl "
            End If
            ' Customers outside the zone are removed by the outer zone chain further down, not by
            ' this subquery.
            custmSQL = custmSQL & " where c.custm_class =  @custm_class  and c.custm_code not in (select c.custm_code "

            custmSQL = custmSQL & "  from tbl_mst_user u ,tbl_mst_customer c , tbl_mst_region r , tbl_sal_visit v"
            If zone_type.Equals(branch) Then
                custmSQL = custmSQL & " ,tbl_mst_province p "
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " ,tbl_mst_province p ,tbl_mst_branch b,  tbl_mst_cluster cl "
            End If
            custmSQL = custmSQL & "  where c.region_code = r.region_code and r.salesrep_code= u.user_code and c.custm_code=v.custm_code  "

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If

            custmSQL = custmSQL & "  and   convert(varchar(15) ,v.visit_dt,111) between  @datefrom and @dateTo) "

            If zone_type.Equals(region) Then
                custmSQL = custmSQL & " and r.region_code=@zone_code"
            ElseIf zone_type.Equals(SalesRep) Then
                custmSQL = custmSQL & " and r.salesrep_code= @zone_code "
            ElseIf zone_type.Equals(province) Then
                custmSQL = custmSQL & " and  r.province_code= @zone_code "
            ElseIf zone_type.Equals(branch) Then
                custmSQL = custmSQL & "  and  r.province_code=p.province_code and p.branch_code=@zone_code"
            ElseIf zone_type.Equals(Cluster) Then
                custmSQL = custmSQL & " and  r.province_code=p.province_code and  " & _
                                            " p.branch_code= b.branch_code  and  " & _
                                            " b.cluster_code=cl.cluster_code and  " & _
                                            " cl.cluster_code=@zone_code"
            End If

            custmSQL = custmSQL & "  and c.region_code= r.region_code  and   r.salesrep_code= u.user_code"
            custmSQL = custmSQL & "  and c.custm_class = cclass.clsId /*and vc.custm_code is null and c.custm_class = @custm_class */"
            custmSQL = custmSQL & " group by user_name,custm_name ,cclass . class order by user_name ,custm_name "

            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, custmSQL, sqlParams)
            Return ds
        Catch ex As Exception
            ' A Nothing zone_type fails at the first Equals call inside the Try and is wrapped
            ' here like any query error.
            Dim objNewException As New fccException
            objNewException.ErrorNumber = ""
            Dim strMessage As String = " exeption in get SaleRepresantativeRep method at masterBusinessRules.vb"
            objNewException.GetErrorMessage(ex, strMessage)
            Throw objNewException

        End Try
    End Function
End Class
