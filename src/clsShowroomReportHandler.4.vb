Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Configuration
Imports System.Web
Imports Security.com.security.util
Imports Security.com.security.arch
Partial Public Class clsShowroomReportHandler
    ''' <summary>
    ''' Lists each active location with loc_type2 'R' that has service invoices in the date range,
    ''' as one loc_name column built from two branches joined by UNION. The first branch covers
    ''' invoices whose model brand_code is in the listed set and appends a fixed suffix to the name.
    ''' The second covers every other brand and prefixes '00'. A location with both kinds of invoice
    ''' therefore appears twice, once per label, and the GROUP BY in each branch keeps each label to
    ''' one row.
    ''' </summary>
    Public Function listShowroomWeek2008(ByVal fromDate As Date, ByVal toDate As Date) As DataSet
        Dim strSQLQuery As String
        Dim ds As DataSet
        Try
            strSQLQuery = ""

            strSQLQuery = ""
            strSQLQuery = strSQLQuery & " SELECT l.loc_name + ' Nokia' as  loc_name"

            ' The comma-separated tables are inner-joined through the WHERE conditions. An invoice
            ' header counts only if its location, model, order and that order's stock row all
            ' exist.
            strSQLQuery = strSQLQuery & " FROM tbl_ser_invoice_hdr h,tbl_mst_stock,tbl_mst_location l,tbl_ser_order,tbl_mst_model"
            strSQLQuery = strSQLQuery & " WHERE h.loc_code = l.loc_code"
            strSQLQuery = strSQLQuery & " AND tbl_mst_model.model_code=h.model_code "
            strSQLQuery = strSQLQuery & "  and h.ord_no = tbl_ser_order.ord_no "
            strSQLQuery = strSQLQuery & "  AND tbl_mst_stock.stk_code = tbl_ser_order.stk_code "
            strSQLQuery = strSQLQuery & " AND	l.active='Y' "
            strSQLQuery = strSQLQuery & " AND	l.loc_type2='R' "
            ' CONVERT style 111 turns trn_dt into 'yyyy/mm/dd' text, and the bounds use the same
            ' pattern, so the text comparison follows calendar order and ignores the time of day.
            ' BETWEEN is inclusive, so an invoice late in the evening of toDate still converts to
            ' toDate's text and is counted.
            strSQLQuery = strSQLQuery & " AND	CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            strSQLQuery = strSQLQuery & " AND tbl_mst_model.brand_code in ('00','02')"
            strSQLQuery = strSQLQuery & " GROUP by l.loc_name"

            ' UNION also drops any exact duplicate between the branches. The suffix and the '00'
            ' prefix keep the two labels of one location from merging into one row.
            strSQLQuery = strSQLQuery & " union"
            strSQLQuery = strSQLQuery & " Select '00'+l.loc_name as loc_name"

            strSQLQuery = strSQLQuery & " FROM tbl_ser_invoice_hdr h,tbl_mst_stock,tbl_mst_location l,tbl_ser_order,tbl_mst_model"
            strSQLQuery = strSQLQuery & " WHERE h.loc_code = l.loc_code"
            strSQLQuery = strSQLQuery & " AND tbl_mst_model.model_code=h.model_code and"
            strSQLQuery = strSQLQuery & " h.ord_no = tbl_ser_order.ord_no AND "
            strSQLQuery = strSQLQuery & " tbl_mst_stock.stk_code = tbl_ser_order.stk_code   "
            strSQLQuery = strSQLQuery & " AND	l.active='Y' "
            strSQLQuery = strSQLQuery & " AND	l.loc_type2='R' "
            strSQLQuery = strSQLQuery & " AND	CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            strSQLQuery = strSQLQuery & " AND tbl_mst_model.brand_code not in ('00','02')"
            strSQLQuery = strSQLQuery & " GROUP by l.loc_name"

            ' With UNION, this ORDER BY sorts the combined rows by the output column name. The
            ' '00'-prefixed labels therefore sort by that prefix rather than next to the suffixed
            ' label of the same location.
            strSQLQuery = strSQLQuery & " ORDER by loc_name"

            ' The session's "DBConnection" value is the appSettings key whose value is the
            ' connection string. The call needs a current HTTP context, and a session without that
            ' entry makes ToString throw a NullReferenceException. Every method below opens its
            ' connection the same way.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            ' Rethrows the caught exception; its stack trace then restarts at this method, as in
            ' the other methods here.
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Uses the same joins, location filters, date test and listed brand codes as the first branch
    ''' of listShowroomWeek2008. It returns the plain location names with no suffix, one row per
    ''' location.
    ''' </summary>
    Public Function listShowroomWeek2008Nokia(ByVal fromDate As Date, ByVal toDate As Date) As DataSet
        Dim strSQLQuery As String
        Dim ds As DataSet
        Try
            strSQLQuery = ""

            strSQLQuery = ""
            strSQLQuery = strSQLQuery & " SELECT l.loc_name  as  loc_name"

            strSQLQuery = strSQLQuery & " FROM tbl_ser_invoice_hdr h,tbl_mst_stock,tbl_mst_location l,tbl_ser_order,tbl_mst_model"
            strSQLQuery = strSQLQuery & " WHERE h.loc_code = l.loc_code"
            strSQLQuery = strSQLQuery & " AND tbl_mst_model.model_code=h.model_code "
            strSQLQuery = strSQLQuery & "  and h.ord_no = tbl_ser_order.ord_no "
            strSQLQuery = strSQLQuery & "  AND tbl_mst_stock.stk_code = tbl_ser_order.stk_code "
            strSQLQuery = strSQLQuery & " AND	l.active='Y' "
            strSQLQuery = strSQLQuery & " AND	l.loc_type2='R' "
            strSQLQuery = strSQLQuery & " AND	CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            strSQLQuery = strSQLQuery & " AND tbl_mst_model.brand_code in ('00','02')"
            strSQLQuery = strSQLQuery & " GROUP by l.loc_name"


            strSQLQuery = strSQLQuery & " ORDER by l.loc_name"

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Counterpart of the listed-brand query above, for every brand outside the listed codes. A
    ''' model whose brand_code is NULL also fails NOT IN, so it appears in neither list.
    ''' </summary>
    Public Function listShowroomWeek2008MT(ByVal fromDate As Date, ByVal toDate As Date) As DataSet
        Dim strSQLQuery As String
        Dim ds As DataSet
        Try
            strSQLQuery = ""

            strSQLQuery = ""
            strSQLQuery = strSQLQuery & " Select l.loc_name as loc_name"

            strSQLQuery = strSQLQuery & " FROM tbl_ser_invoice_hdr h,tbl_mst_stock,tbl_mst_location l,tbl_ser_order,tbl_mst_model"
            strSQLQuery = strSQLQuery & " WHERE h.loc_code = l.loc_code"
            strSQLQuery = strSQLQuery & " AND tbl_mst_model.model_code=h.model_code and"
            strSQLQuery = strSQLQuery & " h.ord_no = tbl_ser_order.ord_no AND "
            strSQLQuery = strSQLQuery & " tbl_mst_stock.stk_code = tbl_ser_order.stk_code   "
            strSQLQuery = strSQLQuery & " AND	l.active='Y' "
            strSQLQuery = strSQLQuery & " AND	l.loc_type2='R' "
            strSQLQuery = strSQLQuery & " AND	CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            strSQLQuery = strSQLQuery & " AND tbl_mst_model.brand_code not in ('00','02')"
            strSQLQuery = strSQLQuery & " GROUP by l.loc_name"

            strSQLQuery = strSQLQuery & " ORDER by l.loc_name"

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Drops the brand filter, so a location is listed once if it has any qualifying invoice in the
    ''' range. A model row is still required by the join.
    ''' </summary>
    Public Function listShowroomWeek2008All(ByVal fromDate As Date, ByVal toDate As Date) As DataSet
        Dim strSQLQuery As String
        Dim ds As DataSet
        Try
            strSQLQuery = ""

            strSQLQuery = ""
            strSQLQuery = strSQLQuery & " SELECT l.loc_name as  loc_name"

            strSQLQuery = strSQLQuery & " FROM tbl_ser_invoice_hdr h,tbl_mst_stock,tbl_mst_location l,tbl_ser_order,tbl_mst_model"
            strSQLQuery = strSQLQuery & " WHERE h.loc_code = l.loc_code"
            strSQLQuery = strSQLQuery & " AND tbl_mst_model.model_code=h.model_code "
            strSQLQuery = strSQLQuery & "  and h.ord_no = tbl_ser_order.ord_no "
            strSQLQuery = strSQLQuery & "  AND tbl_mst_stock.stk_code = tbl_ser_order.stk_code "
            strSQLQuery = strSQLQuery & " AND	l.active='Y' "
            strSQLQuery = strSQLQuery & " AND	l.loc_type2='R' "
            strSQLQuery = strSQLQuery & " AND	CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "

            strSQLQuery = strSQLQuery & " GROUP by l.loc_name"

            strSQLQuery = strSQLQuery & " ORDER by l.loc_name"

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns two constant labels produced by the database without reading any table. The result
    ''' has the same single loc_name column as the location lists above.
    ''' </summary>
    Public Function listShowroomWeek2008wkspBar(ByVal fromDate As Date, ByVal toDate As Date) As DataSet
        Try
            Dim strSQLQuery As String
            Dim ds As DataSet

            strSQLQuery = ""

            strSQLQuery = ""
            strSQLQuery = strSQLQuery & " SELECT 'Baramkeh wksp Nokia' loc_name"
            strSQLQuery = strSQLQuery & " union"
            strSQLQuery = strSQLQuery & " SELECT 'Baramkeh wksp MT' loc_name"

            ' On a UNION of constant SELECTs, the ORDER BY sorts by the alias, so the two rows
            ' come back in the text order of their labels.
            strSQLQuery = strSQLQuery & " ORDER by loc_name"

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Lists the distinct week numbers that have at least one service invoice in the date range, in
    ''' ascending order. Weeks with no invoices produce no row.
    ''' </summary>
    Public Function listShwWeek2008(ByVal fromDate As Date, ByVal toDate As Date) As DataSet
        Dim strSQLQuery As String
        Dim ds As DataSet
        Try
            strSQLQuery = ""

            ' SET DATEFIRST 6 makes Saturday the first day of the week for the rest of this batch,
            ' so DATEPART(WW) moves to the next number on each Saturday. Week 1 is the one holding
            ' 1 January. The week that starts on the first Saturday of a year is therefore week 2,
            ' unless 1 January is itself a Saturday.
            strSQLQuery = strSQLQuery & " set datefirst 6 "
            strSQLQuery = strSQLQuery & "  SELECT DATEPART(WW,h.trn_dt) as weekMonth"

            strSQLQuery = strSQLQuery & " FROM tbl_ser_invoice_hdr h"
            strSQLQuery = strSQLQuery & " WHERE CONVERT(varchar(10),trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            strSQLQuery = strSQLQuery & " GROUP by DATEPART(WW,h.trn_dt) "

            ' Week numbers restart each year. A range that crosses a year end sorts the new year's
            ' low numbers first and can merge weeks that share a number across years.
            strSQLQuery = strSQLQuery & " ORDER by DATEPART(WW,h.trn_dt)"

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Refreshes the current month's commission snapshot, then returns the commission report. The
    ''' delete clears rows created in the current calendar month, the insert copies the present
    ''' output of view_Calc_Commission stamped with getdate(), and the report query runs last.
    ''' Running this twice in one month replaces that month's snapshot instead of doubling it.
    ''' </summary>
    Public Function GetCommission() As DataSet
        Try
            Dim strSQLQuery As String
            Dim ds As DataSet
            strSQLQuery = ""
            ' DATEDIFF(month, ...) is 0 only when created_dt falls in the current calendar month,
            ' so history from earlier months is kept.
            strSQLQuery = "delete from tbl_mst_commission_history where datediff(month,created_dt,getdate())=0 and datediff(year,created_dt,getdate())=0"
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            strSQLQuery = ""
            strSQLQuery = "insert into tbl_mst_commission_history(sahli_code, user_name, net_comm, grand_comm, Type, created_dt,manual)"
            ' The columns map by position: net goes to net_comm, grand_total to grand_comm and
            ' getdate() to created_dt.
            strSQLQuery = strSQLQuery & " select sahli_code,user_name,net,grand_total,type,getdate(),manual from view_Calc_Commission"
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)

            strSQLQuery = ""
            ' Each flag reduces a setting to 'Y' or 'N'. bounce and cs are 'Y' whenever the value
            ' is present and not 100; NULL is read as 100 and gives 'N'. noOfDays is 'Y' only for
            ' exactly 0.5, with NULL read as 1. For example, cs = 80 gives 'Y' and cs NULL gives
            ' 'N'.
            strSQLQuery = strSQLQuery & " select distinct t.sahli_code,t.user_name,t.net_comm,prev,less,(case when isnull(tbl_mst_args_user.bounce,100)!=100 then'Y' else 'N' end) bounce,(case when isnull(tbl_mst_args_user.cs,100)!=100 then'Y' else 'N' end) cs,(case when isnull(noOfDays,1)=0.5 then'Y' else 'N' end) noOfDays ,[current]"
            ' The left join keeps users with no tbl_mst_args_user row, and all three of their
            ' flags come out 'N'. The inner join drops any sahli_code missing from the args view,
            ' and '000000' is excluded. DISTINCT removes rows repeated by the joins.
            strSQLQuery = strSQLQuery & " from view_gen_rep_commission t left join tbl_mst_args_user on t.sahli_code=tbl_mst_args_user.sahli_code inner join view_Get_Args_For_user_bySahliCode on view_Get_Args_For_user_bySahliCode.sahli_code=t.sahli_code where view_Get_Args_For_user_bySahliCode.sahli_code!='000000'"

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns every column of the interim study history view, ordered by stk_code and then
    ''' loc_code. The view defines the column set.
    ''' </summary>
    Public Function GetInterimStudyResult() As DataSet
        Try
            Dim strSQLQuery As String
            Dim ds As DataSet
            strSQLQuery = ""
            strSQLQuery = "select * from View_InterimStudy_Result_history order by stk_code,loc_code"

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of the by-child distribution table with destination and source location
    ''' names, model code and description, qty, sel_price and a level. The inner joins drop a row
    ''' whose stock, model or either location is missing. The left join keeps stock with no level
    ''' row, and ISNULL then reports level 1. A stock code with several level rows repeats its rows
    ''' once per level row.
    ''' </summary>
    Public Function GetInterimDistributionStudyResult() As DataSet
        Try
            Dim strSQLQuery As String
            Dim ds As DataSet
            strSQLQuery = ""

            ' Both location names come out as loc_name, destination first and source second, so
            ' consumers must tell them apart by column position.
            strSQLQuery = strSQLQuery & "select disLoc.loc_name,srcLoc.loc_name,tbl_mst_model.model_code,tbl_mst_model.model_desc,tbl_mst_Distribution_stk_between_loc_by_Child.stk_code,qty,tbl_mst_stock.sel_price,isnull([level],1) [level]"
            strSQLQuery = strSQLQuery & " from tbl_mst_Distribution_stk_between_loc_by_Child"
            strSQLQuery = strSQLQuery & " inner join tbl_mst_stock on tbl_mst_stock.stk_code=tbl_mst_Distribution_stk_between_loc_by_Child.stk_code"
            strSQLQuery = strSQLQuery & " inner join tbl_mst_model on tbl_mst_model.model_code=tbl_mst_stock.model_code"
            strSQLQuery = strSQLQuery & " left join tbl_mst_stk_level on tbl_mst_stk_level.stk_code=tbl_mst_Distribution_stk_between_loc_by_Child.stk_code"
            strSQLQuery = strSQLQuery & " inner join tbl_mst_location disLoc on tbl_mst_Distribution_stk_between_loc_by_Child.disLoc_code=disLoc.loc_code"
            strSQLQuery = strSQLQuery & " inner join tbl_mst_location srcLoc on tbl_mst_Distribution_stk_between_loc_by_Child.srcLoc_code=srcLoc.loc_code"


            strSQLQuery = strSQLQuery & " order by tbl_mst_Distribution_stk_between_loc_by_Child.stk_code"


            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns every sold item line of one stock code between two days inclusive: inv_no,
    ''' mobile_slno, final_price, trn_dt and location name, ordered by location. The stock code is a
    ''' SQL parameter, and Nothing is sent as an empty string. The ByRef arguments are only read.
    ''' </summary>
    Public Function GetShowroomsSalesByStock(ByRef stk_code As String, ByRef from As Date, ByRef todt As Date) As DataSet
        Try
            Dim strSQLQuery As String
            Dim ds As DataSet
            strSQLQuery = ""

            strSQLQuery = strSQLQuery & "select hdr.inv_no,det.stk_code,det.mobile_slno,det.final_price,hdr.trn_dt,loc_name"
            strSQLQuery = strSQLQuery & " from tbl_sal_invoice_det det inner join tbl_sal_invoice_hdr hdr on hdr.inv_no=det.inv_no inner join tbl_mst_location loc on loc.loc_code=hdr.loc_code"
            ' Converting trn_dt to dd/mm/yyyy text (style 103) and back to datetime strips the
            ' time, so both bounds compare whole days. The bounds are inserted as text and parsed
            ' with style 103, so that text must read as day/month/year.
            strSQLQuery = strSQLQuery & " where stk_code=@stk_code and convert(datetime,convert(varchar(10),trn_dt,103),103) >= convert(datetime,'" & from & "',103) and convert(datetime,convert(varchar(10),trn_dt,103),103) <= convert(datetime,'" & todt & "',103)"
            strSQLQuery = strSQLQuery & " order by loc_name"
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery, New SqlParameter("@stk_code", If(stk_code, "")))
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same query as GetInterimDistributionStudyResult, read from the _daily distribution table,
    ''' with the same join and level rules.
    ''' </summary>
    Public Function GetDailyDistributionStudyResult() As DataSet
        Try
            Dim strSQLQuery As String
            Dim ds As DataSet
            strSQLQuery = ""

            strSQLQuery = strSQLQuery & "select disLoc.loc_name,srcLoc.loc_name,tbl_mst_model.model_code,tbl_mst_model.model_desc,tbl_mst_Distribution_stk_between_loc_by_Child_daily.stk_code,qty,tbl_mst_stock.sel_price,isnull([level],1) [level]"
            strSQLQuery = strSQLQuery & " from tbl_mst_Distribution_stk_between_loc_by_Child_daily"
            strSQLQuery = strSQLQuery & " inner join tbl_mst_stock on tbl_mst_stock.stk_code=tbl_mst_Distribution_stk_between_loc_by_Child_daily.stk_code"
            strSQLQuery = strSQLQuery & " inner join tbl_mst_model on tbl_mst_model.model_code=tbl_mst_stock.model_code"
            strSQLQuery = strSQLQuery & " left join tbl_mst_stk_level on tbl_mst_stk_level.stk_code=tbl_mst_Distribution_stk_between_loc_by_Child_daily.stk_code"
            strSQLQuery = strSQLQuery & " inner join tbl_mst_location disLoc on tbl_mst_Distribution_stk_between_loc_by_Child_daily.disLoc_code=disLoc.loc_code"
            strSQLQuery = strSQLQuery & " inner join tbl_mst_location srcLoc on tbl_mst_Distribution_stk_between_loc_by_Child_daily.srcLoc_code=srcLoc.loc_code"


            strSQLQuery = strSQLQuery & " order by tbl_mst_Distribution_stk_between_loc_by_Child_daily.stk_code"


            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of View_sender, in the shape the view defines.
    ''' </summary>
    Public Function GetSaftDistributionStudyResult() As DataSet
        Try
            Dim strSQLQuery As String
            Dim ds As DataSet
            strSQLQuery = ""
            strSQLQuery = "select * from View_sender "

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of View_Buy, in the shape the view defines.
    ''' </summary>
    Public Function GetSaftBuyStudyResult() As DataSet
        Try
            Dim strSQLQuery As String
            Dim ds As DataSet
            strSQLQuery = ""
            strSQLQuery = "select * from View_Buy "

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The procedure name is sent as CommandType.Text. SQL Server runs a batch made of only a
    ''' procedure name as an EXEC of that procedure. This works only while the name stays the sole
    ''' statement and the procedure needs no parameters.
    ''' </summary>
    Public Function GetDailyNotDistributionStudyResult() As DataSet
        Try
            Dim strSQLQuery As String
            Dim ds As DataSet
            strSQLQuery = ""
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, "spr_from_parent_to_child_daily_Zero_Qty")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the same query as GetInterimStudyResult, against the same history view.
    ''' </summary>
    Public Function GetDailyStudyResult() As DataSet
        Try
            Dim strSQLQuery As String
            Dim ds As DataSet
            strSQLQuery = ""
            strSQLQuery = "select * from View_InterimStudy_Result_history order by stk_code,loc_code"

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the code and name of active users whose sahli_code is '000000', the value
    ''' GetCommission filters out. The list is limited to the listed user types and sorted by name.
    ''' </summary>
    Public Function GetUserWithZeroSahliCode() As DataSet
        Try
            Dim strSQLQuery As String
            Dim ds As DataSet
            strSQLQuery = ""
            strSQLQuery = strSQLQuery & "select user_code,user_name from tbl_mst_user where sahli_code ='000000' and user_type in ('U005','U006','U007','U009')  and active='Y'  order by user_name"


            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQLQuery)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the stock-quantity filter procedure with the stock, model and location filters plus a
    ''' category condition derived from userType. paramCase(3) declares indexes 0 to 3, so four
    ''' parameters are sent. Unlike the text queries here, the filters are not coalesced. A
    ''' SqlParameter whose Value is Nothing is not sent, so the procedure's default applies or the
    ''' call fails.
    ''' </summary>
    Public Function listFilterStockQuantity(ByVal userCode As String, _
                                 ByVal rolename As String, _
                                 ByVal strStockCode As String, _
                                 ByVal strModelCode As String, _
                                 ByVal strLocation As String, _
                                 ByVal userType As String) As DataSet

        Dim ObjAuthManager As New AuthorizationManager()
        Dim ds As DataSet
        Dim sqlQuery As String

        Try
            Dim objCategoryMasterHandler As New clsCategoryMasterHandler
            Dim paramCase(3) As SqlParameter
            paramCase(0) = New SqlParameter("@strStockCode", strStockCode)
            paramCase(1) = New SqlParameter("@strModelCode", strModelCode)
            paramCase(2) = New SqlParameter("@strLocation", strLocation)
            ' The text from getCategoryConstraintsCond goes in as a plain parameter value here;
            ' the autoRequisition methods quote it before sending.
            paramCase(3) = New SqlParameter("@catCode", objCategoryMasterHandler.getCategoryConstraintsCond(userType))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_stock_filter_qty_rpt", paramCase)

            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs one batch in three steps. The procedure fills Srep_Temp_finalReport, the SELECT reads
    ''' back the rows for this viewer and user, and the DELETE removes exactly those rows. The
    ''' select must come before the delete, and keying on the pair keeps reports for other pairs
    ''' apart. If the procedure itself returns rows, they become earlier tables in the DataSet,
    ''' ahead of the report table.
    ''' </summary>
    Public Function listSalesRepEvaluation(ByVal viewerUserCode As String, _
                                ByVal userCode As String, ByVal startDate As String, ByVal endDate As String) As DataSet

        Dim ds As DataSet
        Dim sqlQuery As String

        Try
            sqlQuery = "exec spr_srepEvaluateReport @startDate , @endDate , @userCode, @viewerUserCode "

            ' Both factors are cast to decimal(12,2), which rounds, so 0.6666 comes back as 0.67.
            sqlQuery = sqlQuery & " select distinct customerClassId,customerName,customerClassName,numVisitsDone,convert(decimal(12,2),factorVisitsDone) factorVisitsDone,convert(decimal(12,2),factorVisitsAssigned) factorVisitsAssigned ,isVisitFactorAchevied,soldQuantity,minSoldAmount,isSaleFactorAchieved from Srep_Temp_finalReport where viewer_user_code = @viewerUserCode and user_code = @userCode"
            sqlQuery = sqlQuery & " order by customerClassId , customerName "
            sqlQuery = sqlQuery & " DELETE FROM Srep_Temp_finalReport where viewer_user_code = @viewerUserCode and user_code = @userCode"
            ' All four values are sent as parameters, with Nothing becoming an empty string. The
            ' dates stay strings, and the procedure decides how to read them.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sqlQuery, _
                                          New SqlParameter("@startDate", If(startDate, "")), _
                                          New SqlParameter("@endDate", If(endDate, "")), _
                                          New SqlParameter("@userCode", If(userCode, "")), _
                                          New SqlParameter("@viewerUserCode", If(viewerUserCode, "")))
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the auto-requisition procedure for a location with the user's category condition. With
    ''' no As clause the function returns Object, so callers receive the DataSet typed as Object.
    ''' </summary>
    Public Function autoRequisition(ByVal loc_code As String, ByVal userCode As String, _
                                 ByVal rolename As String, ByVal userType As String)

        Dim Sql As String
        Dim objDS As DataSet
        Dim ObjAuthManager As New AuthorizationManager()
        Dim condition As String
        Try
            Dim objCategoryMasterHandler As New clsCategoryMasterHandler
            condition = objCategoryMasterHandler.getCategoryConstraintsCond(userType)

            Dim paramCase(1) As SqlParameter
            paramCase(0) = New SqlParameter("@loc_code", loc_code)
            ' The condition is wrapped in single quotes with any embedded quotes doubled, so the
            ' procedure receives a ready SQL string literal. For example, a condition x'y arrives
            ' as 'x''y'. A Nothing condition makes Replace throw before any database call.
            paramCase(1) = New SqlParameter("@cats", "'" & condition.Replace("'", "''") & "'")

            objDS = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_Auto_Requisite", paramCase)
            Return objDS

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Same steps as autoRequisition, calling the showrooms procedure; the condition is quoted the
    ''' same way.
    ''' </summary>
    Public Function autoRequisitionShowrooms(ByVal loc_code As String, ByVal userCode As String, _
                                ByVal rolename As String, ByVal userType As String)

        Dim Sql As String
        Dim objDS As DataSet
        Dim ObjAuthManager As New AuthorizationManager()
        Dim condition As String
        Try
            Dim objCategoryMasterHandler As New clsCategoryMasterHandler
            condition = objCategoryMasterHandler.getCategoryConstraintsCond(userType)

            Dim paramCase(1) As SqlParameter
            paramCase(0) = New SqlParameter("@loc_code", loc_code)
            paramCase(1) = New SqlParameter("@cats", "'" & condition.Replace("'", "''") & "'")

            objDS = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_Auto_Requisite_showrooms", paramCase)
            Return objDS

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same steps as autoRequisition, calling the salesmen procedure; the condition is quoted the
    ''' same way.
    ''' </summary>
    Public Function autoRequisitionSalesmen(ByVal loc_code As String, ByVal userCode As String, _
                               ByVal rolename As String, ByVal userType As String)

        Dim Sql As String
        Dim objDS As DataSet
        Dim ObjAuthManager As New AuthorizationManager()
        Dim condition As String
        Try
            Dim objCategoryMasterHandler As New clsCategoryMasterHandler
            condition = objCategoryMasterHandler.getCategoryConstraintsCond(userType)

            Dim paramCase(1) As SqlParameter
            paramCase(0) = New SqlParameter("@loc_code", loc_code)
            paramCase(1) = New SqlParameter("@cats", "'" & condition.Replace("'", "''") & "'")

            objDS = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_Auto_Requisite_salesmen", paramCase)
            Return objDS

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same steps as autoRequisition, calling the substores procedure; the condition is quoted the
    ''' same way.
    ''' </summary>
    Public Function autoRequisitionSubStores(ByVal loc_code As String, ByVal userCode As String, _
                               ByVal rolename As String, ByVal userType As String)

        Dim Sql As String
        Dim objDS As DataSet
        Dim ObjAuthManager As New AuthorizationManager()
        Dim condition As String
        Try
            Dim objCategoryMasterHandler As New clsCategoryMasterHandler
            condition = objCategoryMasterHandler.getCategoryConstraintsCond(userType)

            Dim paramCase(1) As SqlParameter
            paramCase(0) = New SqlParameter("@loc_code", loc_code)
            paramCase(1) = New SqlParameter("@cats", "'" & condition.Replace("'", "''") & "'")

            objDS = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_Auto_Requisite_substores", paramCase)
            Return objDS

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Sends the stock codes, quantities and location to the discount procedure unchanged, as three
    ''' string parameters, and returns its result sets. Like the autoRequisition methods, the
    ''' function returns Object.
    ''' </summary>
    Public Function offerDiscount(ByVal stock_codes As String, ByVal qtys As String, ByVal loc_code As String)

        Try
            Dim my_ds As DataSet
            Dim paramCase(2) As SqlParameter
            paramCase(0) = New SqlParameter("@stock_codes", stock_codes)
            paramCase(1) = New SqlParameter("@Qtys", qtys)
            paramCase(2) = New SqlParameter("@loc_code", loc_code)
            my_ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_offer_discount", paramCase)

            Return my_ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function getItemPrice(ByVal stock_codes As String)
        Try
            Dim my_ds As DataSet
            Dim sql As String
            Dim codes As List(Of String) = splitStockCodeList(stock_codes)
            ' Split always yields at least one element, so codes is never empty and neither is the
            ' IN list. An empty input searches for the empty code. SQL Server caps one request at
            ' 2100 parameters, which limits how many codes a call can take.
            Dim params(codes.Count - 1) As SqlParameter
            Dim names(codes.Count - 1) As String
            For i As Integer = 0 To codes.Count - 1
                names(i) = "@stk_code" & i.ToString()
                params(i) = New SqlParameter(names(i), codes(i))
            Next
            sql = "select stk_code,sel_price,shelf_price from tbl_mst_stock where stk_code in (" & String.Join(",", names) & ")"

            my_ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sql, params)
            Return my_ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Parses a SQL-style list such as ('a','b') into plain codes. Nothing is read as empty text,
    ''' and the outer parentheses are stripped only when both are present.
    ''' </summary>
    Private Function splitStockCodeList(ByVal stock_codes As String) As List(Of String)
        Dim codes As New List(Of String)
        Dim list As String = If(stock_codes, "").Trim()
        If list.StartsWith("(") AndAlso list.EndsWith(")") Then
            list = list.Substring(1, list.Length - 2)
        End If
        ' Every comma separates codes, even one inside quotes, and empty parts are kept, so "a,,b"
        ' yields a, an empty code and b.
        For Each part As String In list.Split(","c)
            Dim code As String = part.Trim()
            ' The length check stops a lone quote from being stripped, which would call Substring
            ' with a negative length. Unquoted parts are kept as trimmed text.
            If code.Length >= 2 AndAlso code.StartsWith("'") AndAlso code.EndsWith("'") Then
                code = code.Substring(1, code.Length - 2).Replace("''", "'")
            End If
            codes.Add(code)
        Next
        Return codes
    End Function

    ''' <summary>
    ''' Lists the active locations with loc_type 'S' and loc_type2 'R' that hold positive stock of
    ''' the given code, one row per location, largest total first. stock_codes is compared as one
    ''' whole value and sent as a parameter, with Nothing becoming an empty string.
    ''' </summary>
    Public Function getStockAvailability(ByVal stock_codes As String)
        Try
            Dim my_ds As DataSet
            Dim sql As String
            sql = "select tbl_mst_location.loc_name as Location"
            sql += " from tbl_gen_stock_on_hand inner join tbl_mst_location "
            sql += " on tbl_gen_stock_on_hand.loc_code=tbl_mst_location.loc_code"
            ' Rows with qty of zero or less are removed before grouping, so they neither list a
            ' location nor lower its sum. A location with rows of 3 and 2 totals 5 and sorts ahead
            ' of one with a single row of 4.
            sql += " where(qty > 0)"
            sql += " and loc_type='S' and loc_type2='R' and active='Y'"
            sql += " and stk_code = @stk_code"
            sql += " group by tbl_mst_location.loc_name,stk_code"
            sql += " order by sum(qty) desc,tbl_mst_location.loc_name,stk_code"

            my_ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sql, New SqlParameter("@stk_code", If(stock_codes, "")))
            Return my_ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
