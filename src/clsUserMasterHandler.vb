Option Strict Off
Imports System.Data.SqlClient
Imports Security.com.security.util
Imports Security.com.security.arch

''' <summary>
''' Data-access handler for user master records, login log rows, and a family of commission and
''' showroom sales reports. Every database call finds its connection string the same way. The
''' session entry "DBConnection" holds the name of an appSettings key, and that key's value is what
''' SqlHelper receives. A call therefore needs a live HttpContext with that session entry set.
''' Otherwise the ToString on the missing entry throws before any SQL runs. Most methods pass
''' failures to fccException.GetErrorMessage with a context string and then rethrow, so callers
''' still see the exception.
''' </summary>
Public Class clsUserMasterHandler
    ''' <summary>
    ''' Shared constructor. It runs once, before the first instance is created or the first shared
    ''' member such as list_levels is touched, and records the class name in SecurityInfo.
    ''' </summary>
    Shared Sub New()
        SecurityInfo.setClsName("clsUserMasterHandler")
    End Sub
#Region " Public Functions "

    ''' <summary>
    ''' Calls spr_sal_mobile_salesmen_sales_commission with both bounds passed through as strings,
    ''' so SQL Server does any date conversion and the caller must supply text it can parse. No
    ''' return type is declared, so under Option Strict Off the caller receives the DataSet typed as
    ''' Object. Every GetSalesmen...Commission method in this class keeps this shape and differs
    ''' only in the procedure it names.
    ''' </summary>
    Public Function GetSalesmenMobileCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            ' Upper bound 1 gives two slots. Stored procedure parameters bind by name, so the
            ' order of @from_dt and @to_dt in the array does not matter.
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            ' For example, if Session("DBConnection") holds "MainDb", the appSettings entry named
            ' MainDb supplies the connection string. The procedure name is bracketed, so it is
            ' sent as one quoted identifier.
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_mobile_salesmen_sales_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            ' The exception goes to fccException.GetErrorMessage with a fixed context label before
            ' being rethrown.
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            ' Rethrowing the same exception object keeps its type and message, so a page catching
            ' it sees the database error, not a wrapper.
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, bound to the mobile coverage commission procedure; returns the DataSet as
    ''' Object.
    ''' </summary>
    Public Function GetSalesmenMobileCoverageCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_mobile_salesmen_coverage_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, bound to the mobile visits commission procedure.
    ''' </summary>
    Public Function GetSalesmenMobileVisitsCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_mobile_salesmen_visits_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, bound to the mobile timing commission procedure.
    ''' </summary>
    Public Function GetSalesmenMobileTimingCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_mobile_salesmen_timing_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for the acc group's sales commission procedure; only the procedure name differs
    ''' from the mobile version.
    ''' </summary>
    Public Function GetSalesmenAccCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_acc_salesmen_sales_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Same pattern, bound to the acc timing commission procedure.
    ''' </summary>
    Public Function GetSalesmenAccTimingCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_acc_salesmen_timing_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, bound to the acc coverage commission procedure.
    ''' </summary>
    Public Function GetSalesmenAccCoverageCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_acc_salesmen_coverage_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, bound to the acc visits commission procedure.
    ''' </summary>
    Public Function GetSalesmenAccVisitsCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_acc_salesmen_visits_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for the pcacc group's sales commission procedure.
    ''' </summary>
    Public Function GetSalesmenPCAccCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_pcacc_salesmen_sales_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, bound to the pcacc timing commission procedure.
    ''' </summary>
    Public Function GetSalesmenPCAccTimingCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_pcacc_salesmen_timing_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, bound to the pcacc coverage commission procedure.
    ''' </summary>
    Public Function GetSalesmenPCAccCoverageCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_pcacc_salesmen_coverage_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, bound to the pcacc visits commission procedure.
    ''' </summary>
    Public Function GetSalesmenPCAccVisitsCommission(ByVal FromDt As String, ByVal ToDt As String)
        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_pcacc_salesmen_visits_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Returns user_code, user_name and sahli_code for a fixed list of nine user codes written into
    ''' the query text. Changing who appears means editing that list. The table holds one row per
    ''' listed code found in tbl_mst_user, so fewer than nine rows means some codes are absent from
    ''' the table.
    ''' </summary>
    Public Function GetSalesmenInfos()
        Try

            Dim sParameters(0) As SqlParameter

            Dim sqlstr As String
            sqlstr = "select user_code,user_name,sahli_code from tbl_mst_user where user_code in ('USR1630','USR660','USR868','USR1506','USR349','USR692','USR838','USR298','USR775')"

            Dim DsData As DataSet
            ' The query runs as plain text with no parameters, since nothing in it comes from the
            ' caller.
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sqlstr)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as the other salesmen commission reads, bound to the pcacc new-customers
    ''' commission procedure.
    ''' </summary>
    Public Function GetSalesmenPCAccNewCustCommission(ByVal FromDt As String, ByVal ToDt As String)

        Try

            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@from_dt", FromDt)
            sParameters(1) = New SqlParameter("@to_dt", ToDt)


            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_sal_pcacc_salesmen_new_customers_commission]", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Sums additional_com per user_code from tbl_mst_salesmen_category, giving one row per user
    ''' with the total in column Com. For example, two category rows of 5 and 10 for one user give
    ''' Com = 15. SUM skips NULLs, and a user whose values are all NULL gets Com = NULL, which shows
    ''' as DBNull in the DataSet.
    ''' </summary>
    Public Function GetSalesmenAdditionalComm() As DataSet

        Try
            Dim DsData As DataSet
            Dim sqlstr As String
            sqlstr = "select sum(additional_com) Com,user_code from tbl_mst_salesmen_category group by user_code"
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sqlstr)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    Public Function InsertData(ByVal objDClass As clsUserMaster) As Boolean
        '05/02/11 objDClass.m_level
        Try
            ' Upper bound 15 gives sixteen slots, indices 0 to 15. Adding a parameter means
            ' raising this bound, or the new assignment throws IndexOutOfRangeException.
            Dim sParameters(15) As SqlParameter
            With objDClass
                sParameters(0) = New SqlParameter("@user_code", .user_code)
                sParameters(1) = New SqlParameter("@user_name", .user_name)
                sParameters(2) = New SqlParameter("@user_type", .user_type)
                sParameters(3) = New SqlParameter("@loc_code", .loc_code)
                sParameters(4) = New SqlParameter("@civil_id", .civil_id)
                sParameters(5) = New SqlParameter("@addr1", .addr1)
                sParameters(6) = New SqlParameter("@addr2", .addr2)
                sParameters(7) = New SqlParameter("@phone", .phone)
                sParameters(8) = New SqlParameter("@email_id", .email_id)
                sParameters(9) = New SqlParameter("@pwd", .pwd)
                sParameters(10) = New SqlParameter("@upd_by", .upd_by)
                sParameters(11) = New SqlParameter("@upd_dt", .upd_dt)
                sParameters(12) = New SqlParameter("@active", .active)
                sParameters(13) = New SqlParameter("@created_by", .created_by)
                sParameters(14) = New SqlParameter("@created_dt", .created_dt)
                sParameters(15) = New SqlParameter("@level", .m_level)
            End With
            Dim nValue As Integer
            ' ExecuteNonQuery returns the affected-row count reported for the procedure call.
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_mst_user", sParameters)
            ' Any nonzero count, including the -1 ADO.NET reports when the procedure turns row
            ' counts off, yields True; only 0 yields False. Database errors do not reach this test
            ' because they arrive as exceptions.
            If nValue <> 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Reads the addr2 column for objDClass.user_code and returns it as text. ExecuteScalar gives
    ''' Nothing when no row matches, which becomes "". A NULL addr2 arrives as DBNull, whose
    ''' ToString is also "", so the result is "" in both cases.
    ''' </summary>
    Public Function GetAllowIPs(ByVal objDClass As clsUserMaster) As String
        Try

            Dim strQuery As String
            ' Single quotes in the code are doubled, so input such as ab'c becomes ab''c and stays
            ' inside the string literal.
            strQuery = "SELECT addr2 FROM tbl_mst_user where user_code='" & Replace(objDClass.user_code, "'", "''") & "'"
            Dim user_level As Object = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)
            If user_level Is Nothing Then Return ""

            Return user_level.ToString()
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User insertion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as GetAllowIPs but for the level column. It returns "" for an unknown user, and
    ''' the level text otherwise.
    ''' </summary>
    Public Function GetUserLevel(ByVal user_code As String) As String
        Try
            ' Without an As clause and with Option Strict Off, strQuery is typed from its String
            ' initializer.
            Dim strQuery = "select level from tbl_mst_user where user_code='" & Replace(user_code, "'", "''") & "'"
            Dim user_level As Object = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)
            If user_level Is Nothing Then Return ""

            Return user_level.ToString()
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User level "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Looks up the description of user_type_code among tbl_mst_group rows whose gp_code_def is
    ''' 'user'. It returns True only when that description begins with the fixed prefix in the test.
    ''' No matching row gives Nothing and so False.
    ''' </summary>
    Public Function isAcerUserType(ByVal user_type_code As String) As Boolean
        Try
            Dim strQuery = "select gp_desc from tbl_mst_group where gp_code = '" & Replace(user_type_code, "'", "''") & "' and gp_code_def = 'user'"
            ' Under Option Strict Off the scalar Object is converted to String implicitly before
            ' the prefix test.
            Dim type_desc As String = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)

            ' AndAlso stops before StartsWith when type_desc is Nothing. StartsWith with a single
            ' string argument is case-sensitive, so a description differing from the prefix only
            ' in letter case gives False.
            If type_desc IsNot Nothing AndAlso type_desc.StartsWith("Acer") Then
                Return True
            Else
                Return False
            End If
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User updation "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Adds one row pairing user_code with URL to tbl_mst_Functionality. The function never assigns
    ''' a result, so callers receive Nothing. Failures reach the caller only as the rethrown
    ''' exception, with no fccException logging here.
    ''' </summary>
    Public Function AddURLtoDB(ByVal user_code As String, ByVal URL As String)
        Dim strSQL As String
        Try
            strSQL = "insert into tbl_mst_Functionality (user_code,URL)"
            ' Both values have their quotes doubled before being placed in the VALUES list.
            strSQL = strSQL & "values ('" & Replace(user_code, "'", "''") & "','" & Replace(URL, "'", "''") & "')"
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Returns the role rows for one user on one page, where page_name must equal URL exactly. The
    ''' left joins keep rows whose cat_code or model_code has no match. ISNULL turns every missing
    ''' code or description into "", so callers compare with "" instead of testing for DBNull. An
    ''' empty table means the user has no entry for that page.
    ''' </summary>
    Public Function GetRolesForUser(ByVal user_code As String, ByVal URL As String) As DataSet
        Dim strSQL As String
        Try
            strSQL = "select user_code,page_name,ISNULL(tbl_umt_role_functionality_pages.cat_code,'') cat_code,ISNULL(tbl_umt_role_functionality_pages.model_code,'') model_code,ISNULL(functionality ,'') functionality,ISNULL(cat_desc,'') cat_desc,ISNULL(model_desc,'') model_desc"
            ' The joins are on the role table's own cat_code and model_code, so each role row
            ' appears once per matching category and model row.
            strSQL = strSQL + " from tbl_umt_role_functionality_pages left join tbl_gen_category on tbl_umt_role_functionality_pages.cat_code=tbl_gen_category.cat_code left join tbl_mst_model on tbl_umt_role_functionality_pages.model_code=tbl_mst_model.model_code "
            strSQL = strSQL & " where  user_code='" & Replace(user_code, "'", "''") & "' and page_name='" & Replace(URL, "'", "''") & "'"
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Lists active users (active = 'Y') at one location whose user_type is one of the seven codes
    ''' written into the query. An unknown loc_code yields an empty table, not an error.
    ''' </summary>
    Public Function GetSalesUser(ByVal loc_code As String) As DataSet
        Try
            Dim strSQL As String
            strSQL = "select user_code,user_name"
            strSQL = strSQL + " from tbl_mst_user"
            strSQL = strSQL & " where  loc_code='" & Replace(loc_code, "'", "''") & "' and user_type in('U004','U040','U039','U041','U043','U042','U038') and active='Y'"
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Lists every active user at one location regardless of user_type, with the same two columns
    ''' as GetSalesUser.
    ''' </summary>
    Public Function GetUserByLocCode(ByVal loc_code As String) As DataSet
        Try
            Dim strSQL As String
            strSQL = "select user_code,user_name"
            strSQL = strSQL + " from tbl_mst_user"
            strSQL = strSQL & " where  loc_code='" & Replace(loc_code, "'", "''") & "' and active='Y'"
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Throw exp
        End Try
    End Function

    Public Function UpdateData(ByVal objDClass As clsUserMaster) As Boolean
        '05/02/11 objDClass.m_level
        Try
            Dim sParameters(13) As SqlParameter

            With objDClass
                sParameters(0) = New SqlParameter("@user_code", .user_code)
                sParameters(1) = New SqlParameter("@user_name", .user_name)
                sParameters(2) = New SqlParameter("@user_type", .user_type)
                sParameters(3) = New SqlParameter("@loc_code", .loc_code)
                sParameters(4) = New SqlParameter("@civil_id", .civil_id)
                sParameters(5) = New SqlParameter("@addr1", .addr1)
                sParameters(6) = New SqlParameter("@addr2", .addr2)
                sParameters(7) = New SqlParameter("@phone", .phone)
                sParameters(8) = New SqlParameter("@email_id", .email_id)
                sParameters(9) = New SqlParameter("@pwd", .pwd)
                sParameters(10) = New SqlParameter("@upd_by", .upd_by)
                sParameters(11) = New SqlParameter("@upd_dt", .upd_dt)
                sParameters(12) = New SqlParameter("@active", .active)
                sParameters(13) = New SqlParameter("@level", .m_level)
            End With
            Dim nValue As Integer
            ' The procedure name is given unbracketed; SqlHelper sends it as the command text for
            ' a stored procedure call.
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_user", sParameters)

            If nValue <> 0 Then
                Return True
            Else
                Return False
            End If

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " User updation "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    Public Function DeleteData(ByVal objDClass As clsUserMaster) As Boolean
        Dim ex As New AuthorizationManager
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@user_code", objDClass.user_code)
            ' @message is a varchar(10) output parameter, so the procedure's reply must fit in ten
            ' characters.
            sParameters(1) = New SqlParameter("@message", SqlDbType.VarChar, 10)
            sParameters(1).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Delete_tbl_mst_user", sParameters)

            ' ADO.NET fills output values only after the command completes, which is why this read
            ' comes after ExecuteNonQuery.
            Dim message As String = sParameters(1).Value.ToString
            ' CType from String to Boolean accepts the words True and False and numeric text,
            ' where 0 gives False and any other number True. Any other text, including the "" a
            ' NULL output becomes, throws InvalidCastException, which the Catch logs and rethrows.
            Return CType(message, Boolean)
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " :- User deletion "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try

    End Function

    ''' <summary>
    ''' Diagnostic twin of LoadData. It runs the same query and copies the same fields into
    ''' objClassData, but appends a StepN marker after each stage and returns text instead of a
    ''' Boolean. It returns "" when the row loads and also when no row matches. On an exception it
    ''' returns the markers collected so far instead of rethrowing.
    ''' </summary>
    Public Function LoadDataTest(ByRef objClassData As clsUserMaster) As String
        Dim strMsg As String = ""
        Dim sParameters() As SqlParameter
        Dim strSQL As String

        Try
            Dim strCode As String
            strCode = Replace(objClassData.user_code, "'", "''")
            ReDim sParameters(0)
            Dim blnFound As Boolean = False
            strSQL = "SELECT UM.user_code,UM.user_name,ISNULL((SELECT distinct GP.gp_desc from tbl_mst_group GP where GP.gp_code=UM.user_type and UM.user_code = '" & strCode & "'),'') user_typ, UM.user_type," & _
                    "ISNULL((Select distinct LOC.loc_name from tbl_mst_location LOC where LOC.loc_code = UM.loc_code and UM.user_code = '" & strCode & "'),'')"
            strSQL = strSQL + " loc_cd,UM.loc_code, UM.civil_id,UM.addr1,UM.addr2,UM.phone,UM.email_id,UM.pwd,UM.upd_by,UM.upd_dt,"
            strSQL = strSQL + "UM.active,UM.level FROM tbl_mst_user UM WHERE UM.user_code = '" & strCode & "'"
            ' The markers record the last stage that finished. A failure while copying phone
            ' leaves "Step0Step1Step2Step3Step4Step5Step6Step7Step8Step9Step10Step11", since
            ' Step12 is appended only after phone.
            strMsg = strMsg & "Step0"
            sParameters(0) = New SqlParameter("@strSQL", strSQL)
            strMsg = strMsg & "Step1"
            Dim dtrRead As SqlDataReader
            dtrRead = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", sParameters)
            strMsg = strMsg & "Step2"

            If dtrRead.Read() Then
                strMsg = strMsg & "Step3"
                objClassData.user_code = dtrRead("user_code")
                strMsg = strMsg & "Step4"
                objClassData.user_name = dtrRead("user_name")
                strMsg = strMsg & "Step5"
                objClassData.user_type = dtrRead("user_type")
                strMsg = strMsg & "Step6"
                objClassData.m_level = dtrRead("level")
                strMsg = strMsg & "Step7"
                objClassData.loc_code = dtrRead("loc_code")
                strMsg = strMsg & "Step8"
                objClassData.civil_id = dtrRead("civil_id")
                strMsg = strMsg & "Step9"
                objClassData.addr1 = dtrRead("addr1")
                strMsg = strMsg & "Step10"
                objClassData.addr2 = dtrRead("addr2")
                strMsg = strMsg & "Step11"
                objClassData.phone = dtrRead("phone")
                strMsg = strMsg & "Step12"
                objClassData.email_id = dtrRead("email_id")
                strMsg = strMsg & "Step13"
                Dim enc As New clsCryptography
                objClassData.pwd = enc.Decrypt(dtrRead("pwd").ToString())
                strMsg = strMsg & "Step14"
                objClassData.upd_by = dtrRead("upd_by")
                strMsg = strMsg & "Step15"
                objClassData.upd_dt = dtrRead("upd_dt")
                strMsg = strMsg & "Step16"
                objClassData.active = dtrRead("active")
                strMsg = strMsg & "Step17"
                objClassData.active = dtrRead("active")
                ' This marker repeats Step0 after the second active copy. A result ending in
                ' "Step17Step0" therefore means the user_typ copy failed, and one ending in
                ' "Step18" means loc_cd failed.
                strMsg = strMsg & "Step0"

                objClassData.user_typ = dtrRead("user_typ")
                strMsg = strMsg & "Step18"
                objClassData.loc_cd = dtrRead("loc_cd")
                strMsg = strMsg & "Step19"
                blnFound = True
            End If
            dtrRead.Close()
            Return ""
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " Loading of User records "
            ' The Catch returns the marker string instead of rethrowing, so the caller sees
            ' progress text and no exception.
            Return strMsg
        End Try
    End Function

    ''' <summary>
    ''' Fills objClassData, passed ByRef, from the tbl_mst_user row whose code matches
    ''' objClassData.user_code. Returns True when a row was read. Only the first row returned is
    ''' copied. When no row matches, objClassData keeps its previous values and the result is False.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsUserMaster) As Boolean
        Dim sParameters() As SqlParameter
        Dim strSQL As String

        Try
            Dim strCode As String
            ' The escaped code is reused three times in the query: in both subqueries and in the
            ' outer WHERE.
            strCode = Replace(objClassData.user_code, "'", "''")
            ReDim sParameters(0)
            Dim blnFound As Boolean = False
            ' Two correlated subqueries fetch the group description as user_typ and the location
            ' name as loc_cd. ISNULL makes them "" when user_type or loc_code has no match.
            ' DISTINCT collapses repeated identical descriptions into one value.
            strSQL = "SELECT UM.user_code,UM.user_name,ISNULL((SELECT distinct GP.gp_desc from tbl_mst_group GP where GP.gp_code=UM.user_type and UM.user_code = '" & strCode & "'),'') user_typ, UM.user_type," & _
                    "ISNULL((Select distinct LOC.loc_name from tbl_mst_location LOC where LOC.loc_code = UM.loc_code and UM.user_code = '" & strCode & "'),'')"
            strSQL = strSQL + " loc_cd,UM.loc_code, UM.civil_id,UM.addr1,UM.addr2,UM.phone,UM.email_id,UM.pwd,UM.upd_by,UM.upd_dt,"
            strSQL = strSQL + "UM.active,UM.level FROM tbl_mst_user UM WHERE UM.user_code = '" & strCode & "'"
            ' The finished SELECT text is passed as the @strSQL value of sp_ResSelect rather than
            ' run directly. The user code is already embedded in it with quotes doubled.
            sParameters(0) = New SqlParameter("@strSQL", strSQL)
            Dim dtrRead As SqlDataReader
            dtrRead = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", sParameters)
            ' Read advances to the first row. A second row for the same code, if the procedure
            ' returned one, would be ignored.
            If dtrRead.Read() Then
                objClassData.user_code = dtrRead("user_code")
                objClassData.user_name = dtrRead("user_name")
                objClassData.user_type = dtrRead("user_type")
                objClassData.m_level = dtrRead("level")
                objClassData.loc_code = dtrRead("loc_code")
                objClassData.civil_id = dtrRead("civil_id")
                objClassData.addr1 = dtrRead("addr1")
                objClassData.addr2 = dtrRead("addr2")
                objClassData.phone = dtrRead("phone")
                objClassData.email_id = dtrRead("email_id")
                Dim enc As New clsCryptography
                ' The stored pwd goes through clsCryptography.Decrypt, so objClassData.pwd holds
                ' the decrypted form. LoadDataR copies the column without this step.
                objClassData.pwd = enc.Decrypt(dtrRead("pwd").ToString())
                objClassData.upd_by = dtrRead("upd_by")
                objClassData.upd_dt = dtrRead("upd_dt")
                objClassData.active = dtrRead("active")
                objClassData.active = dtrRead("active")

                objClassData.user_typ = dtrRead("user_typ")
                objClassData.loc_cd = dtrRead("loc_cd")

                blnFound = True
            End If
            ' Closing the reader here ends the read on the normal path. blnFound is set only
            ' inside the Read branch, so it reports whether a row existed.
            dtrRead.Close()
            Return blnFound
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " Loading of User records "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Variant of LoadData that also fills province_code from the user's location and copies pwd
    ''' exactly as stored, without Decrypt. Its subqueries have no DISTINCT or user_code filter.
    ''' Each lookup table must therefore hold at most one row per code for the query to succeed.
    ''' </summary>
    Public Function LoadDataR(ByRef objClassData As clsUserMaster) As Boolean
        Dim sParameters() As SqlParameter
        Dim strSQL As String

        Try
            Dim strCode As String
            strCode = Replace(objClassData.user_code, "'", "''")
            ReDim sParameters(0)

            Dim blnFound As Boolean = False

            strSQL = "SELECT UM.user_code,UM.user_name,ISNULL((SELECT GP.gp_desc from tbl_mst_group GP where GP.gp_code=UM.user_type),'') user_typ, UM.user_type, "
            strSQL = strSQL + "ISNULL((Select LOC.loc_name  from tbl_mst_location LOC where LOC.loc_code = UM.loc_code),'')loc_cd ,"
            ' province_code comes from a third subquery on tbl_mst_location with the same loc_code
            ' match, and is "" when the location is unknown.
            strSQL = strSQL + "ISNULL((Select LOC.province_code  from tbl_mst_location LOC where LOC.loc_code = UM.loc_code),'') province_code ,"
            strSQL = strSQL + "UM.loc_code, UM.civil_id,UM.addr1,UM.addr2,UM.phone,UM.email_id, "
            strSQL = strSQL + "UM.pwd,UM.upd_by,UM.upd_dt,UM.active,UM.level FROM tbl_mst_user UM WHERE UM.user_code ='" & strCode & "'"
            sParameters(0) = New SqlParameter("@strSQL", strSQL)
            Dim dtrRead As SqlDataReader
            dtrRead = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", sParameters)
            If dtrRead.Read() Then
                objClassData.user_code = dtrRead("user_code")
                objClassData.user_name = dtrRead("user_name")
                objClassData.user_type = dtrRead("user_type")
                objClassData.m_level = dtrRead("level")
                objClassData.loc_code = dtrRead("loc_code")
                objClassData.civil_id = dtrRead("civil_id")
                objClassData.addr1 = dtrRead("addr1")
                objClassData.addr2 = dtrRead("addr2")
                objClassData.phone = dtrRead("phone")
                objClassData.email_id = dtrRead("email_id")
                ' pwd is assigned straight from the reader. Callers of LoadDataR get the stored
                ' value, while callers of LoadData get the Decrypt result.
                objClassData.pwd = dtrRead("pwd")
                objClassData.upd_by = dtrRead("upd_by")
                objClassData.upd_dt = dtrRead("upd_dt")
                objClassData.active = dtrRead("active")
                objClassData.active = dtrRead("active")

                objClassData.user_typ = dtrRead("user_typ")
                objClassData.loc_cd = dtrRead("loc_cd")
                objClassData.province_code = dtrRead("province_code")
                blnFound = True
            End If
            dtrRead.Close()
            Return blnFound
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " Loading of User records "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Lists users with their group description and location name, ordered by user_name, optionally
    ''' limited to one location. The comma joins act as inner joins, so a user whose loc_code or
    ''' user_type has no match in tbl_mst_location or tbl_mst_group is left out. An empty
    ''' sLocationcode, the default, returns every location.
    ''' </summary>
    Public Function listData(Optional ByVal sLocationcode As String = "") As DataSet
        ' Records the method and class names in SecurityInfo before the query runs.
        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsUserMasterHandler")

        Dim ex As New AuthorizationManager
        Try
            Dim strSQL As String
            strSQL = " SELECT US.user_code, US.user_name, GP.gp_desc, LOC.loc_name, US.civil_id, US.active "
            strSQL += " FROM tbl_mst_user US , tbl_mst_location LOC, tbl_mst_group GP "
            strSQL += " WHERE US.loc_code=LOC.loc_code and GP.gp_code= US.user_type "
            ' Both branches end with ORDER BY, because the location filter has to come before it
            ' in the query text.
            If sLocationcode <> "" Then
                strSQL += " AND LOC.loc_code='" & Replace(sLocationcode, "'", "''") & "' ORDER BY US.user_name "
            Else
                strSQL += " ORDER BY US.user_name "
            End If
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " Listing of user records "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Same query as listData but limited to users with active = 'Y'. The location filter and
    ''' ordering work identically.
    ''' </summary>
    Public Function listDataNew(Optional ByVal sLocationcode As String = "") As DataSet
        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsUserMasterHandler")

        Dim ex As New AuthorizationManager
        Try
            Dim strSQL As String
            strSQL = " SELECT US.user_code, US.user_name, GP.gp_desc, LOC.loc_name, US.civil_id, US.active "
            strSQL += " FROM tbl_mst_user US , tbl_mst_location LOC, tbl_mst_group GP "
            strSQL += " WHERE US.loc_code=LOC.loc_code and GP.gp_code= US.user_type and  US.active='Y' "
            If sLocationcode <> "" Then
                strSQL += " AND LOC.loc_code='" & Replace(sLocationcode, "'", "''") & "' ORDER BY US.user_name "
            Else
                strSQL += " ORDER BY US.user_name "
            End If
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " Listing of user records "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Runs the user search join over users, levels, locations and groups, with strSearch appended
    ''' verbatim as extra WHERE text. The base text ends at US.user_type with no trailing space, so
    ''' strSearch must be SQL starting with a space and AND, for example " and US.active='Y'". It
    ''' must not be Nothing, since Equals is called on it. No ORDER BY is added.
    ''' </summary>
    Public Function SearchData(ByVal strSearch As String) As DataSet
        SecurityInfo.setMethodName("SearchData")
        SecurityInfo.setClsName("clsUserMasterHandler")
        Dim ex As New AuthorizationManager
        Try
            Dim strSQL As String
            ' Joining tbl_mst_user_level through US.level also drops users whose level has no
            ' matching level_code, unlike listData.
            strSQL = "SELECT US.user_code, US.user_name,le.level_desc, GP.gp_desc, LOC.loc_name, civil_id, US.active FROM tbl_mst_user US ,tbl_mst_user_level le , tbl_mst_location LOC, tbl_mst_group GP where US.loc_code=LOC.loc_code and  US.level=le.level_code and GP.gp_code= US.user_type"
            If Not strSearch.Equals("") Then
                strSQL += strSearch
            End If
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds

        Catch exp As Exception
            Dim objfccEx As New fccException
            ' The context label here includes exp.Message, so the logged text carries the SQL
            ' error, which helps spot a malformed strSearch.
            Dim msg_s As String = " Searching of user records ----" & exp.Message
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try

    End Function

    ''' <summary>
    ''' Same search as SearchData, but the base text ends with a space, so strSearch can start
    ''' directly with "and". Rows are ordered by user_name, added after the caller's clause.
    ''' </summary>
    Public Function SearchDataOrderByName(ByVal strSearch As String) As DataSet
        SecurityInfo.setMethodName("SearchData")
        SecurityInfo.setClsName("clsUserMasterHandler")
        Dim ex As New AuthorizationManager
        Try
            Dim strSQL As String
            strSQL = "SELECT US.user_code, US.user_name,le.level_desc, GP.gp_desc, LOC.loc_name, civil_id, US.active FROM tbl_mst_user US ,tbl_mst_user_level le , tbl_mst_location LOC, tbl_mst_group GP where US.loc_code=LOC.loc_code and  US.level=le.level_code and GP.gp_code= US.user_type "
            If Not strSearch.Equals("") Then
                strSQL += strSearch
            End If
            ' ORDER BY is appended after strSearch, so strSearch must not contain its own ORDER BY
            ' or the query has two.
            strSQL = strSQL + " order by US.user_name"
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " Searching of user records ----" & exp.Message
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try

    End Function

    ''' <summary>
    ''' Same search again, with the join conditions wrapped in parentheses, which does not change
    ''' the result. "order by" is appended with no leading space, so a non-empty strSearch should
    ''' end with a space to keep that keyword separate.
    ''' </summary>
    Public Function SearchDataByClasType(ByVal strSearch As String) As DataSet
        Try
            Dim strSQL As String
            strSQL = "SELECT US.user_code, US.user_name,le.level_desc, GP.gp_desc, LOC.loc_name, civil_id, US.active "
            strSQL += "FROM tbl_mst_user US ,tbl_mst_user_level le , tbl_mst_location LOC, tbl_mst_group GP "
            ' The parentheses group the two join conditions and are joined to the group condition
            ' by AND, matching the other search methods.
            strSQL += "where(US.loc_code = Loc.loc_code And US.level = le.level_code) "
            strSQL += "and GP.gp_code = US.user_type "
            If Not strSearch.Equals("") Then
                strSQL += strSearch
            End If
            strSQL = strSQL + "order by US.user_name"
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds

        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " Searching of user records ----" & exp.Message
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try

    End Function

    ''' <summary>
    ''' Returns an open SqlDataReader of users with one user_type, optionally at one location, in no
    ''' set order and including inactive users. The caller owns the reader and must close it so its
    ''' connection is released.
    ''' </summary>
    Public Function listUserforUserType(ByVal sUserType As String, Optional ByVal sLocCode As String = "") As SqlDataReader
        SecurityInfo.setMethodName("listUserforUserType")
        SecurityInfo.setClsName("clsUserMasterHandler")

        Try
            Dim strSQL As String
            strSQL = "SELECT user_code, user_name, user_type, loc_code, civil_id, active FROM tbl_mst_user"
            strSQL = strSQL & " WHERE user_type='" & Replace(sUserType, "'", "''") & "'"
            ' An empty sLocCode, the default, skips the location filter and matches every
            ' location.
            If Not sLocCode = "" Then
                strSQL = strSQL & " AND loc_code='" & Replace(sLocCode, "'", "''") & "'"
            End If

            Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " Listing of user type and loc for user records "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function


    'Listing all active users for specified user type
    Public Function listUserforUserTypeActive(ByVal sUserType As String, Optional ByVal sLocCode As String = "") As SqlDataReader

        ' Returns an open SqlDataReader, ordered by user_name, that the caller must close.
        Try
            Dim strSQL As String
            strSQL = "SELECT user_code, user_name, user_type, loc_code, civil_id, active FROM tbl_mst_user"
            ' Asking for U006 widens the filter to U006 and U051 together. Any other type matches
            ' exactly, with its quotes doubled.
            If sUserType = "U006" Then
                strSQL = strSQL & " WHERE user_type in ('U006','U051') "
            Else
                strSQL = strSQL & " WHERE user_type='" & Replace(sUserType, "'", "''") & "' "
            End If
            If (sLocCode <> "") Then
                strSQL += " AND loc_code='" & Replace(sLocCode, "'", "''") & "' "
            End If
            ' The active filter and ordering are appended last, after the optional location
            ' clause, so they apply to both type branches.
            strSQL += " AND active='Y' order by user_name"

            Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " listind user type for active user records "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' DataSet form of listUserforUserTypeActive that also fixes user_code. The result holds only
    ''' rows for that one user and is empty when the user is inactive, at another location, or of a
    ''' different type. A non-empty table therefore means the user passes every filter.
    ''' </summary>
    Public Function listUserforUserTypeActiveDS(ByVal sUserType As String, ByVal user_code As String, Optional ByVal sLocCode As String = "") As DataSet

        Try
            Dim strSQL As String
            strSQL = "SELECT user_code, user_name, user_type, loc_code, civil_id, active FROM tbl_mst_user"
            If sUserType = "U006" Then
                strSQL = strSQL & " WHERE user_type in ('U006','U051') "
            Else
                strSQL = strSQL & " WHERE user_type='" & Replace(sUserType, "'", "''") & "' "
            End If
            If (sLocCode <> "") Then
                strSQL += " AND loc_code='" & Replace(sLocCode, "'", "''") & "' "
            End If
            ' The user_code condition sits between the optional location clause and the active
            ' filter, so every condition is joined by AND.
            strSQL = strSQL & " and user_code ='" & Replace(user_code, "'", "''") & "'"
            strSQL += " AND active='Y' order by user_name"

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Lists active users whose user_type equals sUserType or is U001, ordered by name. U001 users
    ''' appear in every call, whatever type is asked for.
    ''' </summary>
    Public Function listUserActive(ByVal sUserType As String, ByVal user_code As String) As DataSet

        Try
            Dim strSQL As String
            strSQL = "SELECT user_code, user_name FROM tbl_mst_user"
            ' The parentheses keep the OR inside the type test, so the active filter applies to
            ' both types.
            strSQL = strSQL & " WHERE (user_type='" & Replace(sUserType, "'", "''") & "' OR user_type='U001') "
            strSQL += " AND active='Y' order by user_name"

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Throw exp
        End Try
    End Function

    'Changes this function to return how many user records exists with the given user code
    Public Function listDataNumber(ByVal StrUserCode As String) As Integer
        Try
            Dim strSQL As String
            strSQL = "SELECT COUNT(user_code) AS Expr1 FROM tbl_mst_user WHERE user_code = '" & Replace(StrUserCode, "'", "''") & "'"
            ' COUNT always yields one row, so the scalar is never Nothing. The Object is converted
            ' to Integer implicitly and is 0 for an unknown code, otherwise the number of rows
            ' with that code. Assigning to the function name sets the return value.
            listDataNumber = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Throw exp
        End Try

    End Function

    ''' <summary>
    ''' Shared, so it can be called without an instance, but it still needs the session entry for
    ''' its connection string. It has no Try block, so errors reach the caller without fccException
    ''' logging.
    ''' </summary>
    Public Shared Function list_levels() As DataSet
        Dim strSQL As String
        strSQL = "select level_code ,level_desc from tbl_mst_user_level"

        Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
    End Function

    ''' <summary>
    ''' Sends user_code, pwd and upd_by to spr_Change_Password. Returns True for any nonzero row
    ''' count and False for 0. pwd is passed exactly as held in objDClass.
    ''' </summary>
    Public Function ChangePassword(ByVal objDClass As clsUserMaster) As Boolean
        Try
            Dim sParameters(2) As SqlParameter
            With objDClass
                sParameters(0) = New SqlParameter("@user_code", .user_code)
                sParameters(1) = New SqlParameter("@pwd", .pwd)
                sParameters(2) = New SqlParameter("@upd_by", .upd_by)
            End With
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Change_Password", sParameters)
            If nValue <> 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " Changing password for the user "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Runs spr_mst_commission_salesmen for one user and user type over a date range. Both date
    ''' strings go through clsCommonFunctions.InvertDateMonth before binding. Callers must supply
    ''' them in the form that helper expects, not the form the procedure receives. The logged
    ''' context is the exception's own message.
    ''' </summary>
    Public Function salesmenCommission(ByVal dateFrom As String, ByVal dateTo As String, ByVal user_code As String, ByVal user_type As String)
        Try
            Dim sParameters(3) As SqlParameter
            ' Convert.ToString on a String returns the same string, so the value InvertDateMonth
            ' receives is the caller's text.
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            sParameters(2) = New SqlParameter("@user_code", user_code)
            sParameters(3) = New SqlParameter("@user_type", user_type)

            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_salesmen", sParameters)

            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Identical to salesmenCommission: same procedure, same date conversion, same parameters.
    ''' Either method gives the same result for the same input.
    ''' </summary>
    Public Function salesmenCommission2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal user_code As String, ByVal user_type As String)
        Try
            Dim sParameters(3) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            sParameters(2) = New SqlParameter("@user_code", user_code)
            sParameters(3) = New SqlParameter("@user_type", user_type)

            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_salesmen", sParameters)

            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same shape as salesmenCommission but calls spr_mst_commission_salesmenNew.
    ''' </summary>
    Public Function salesmenCommissionnNew(ByVal dateFrom As String, ByVal dateTo As String, ByVal user_code As String, ByVal user_type As String)
        Try
            Dim sParameters(3) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            sParameters(2) = New SqlParameter("@user_code", user_code)
            sParameters(3) = New SqlParameter("@user_type", user_type)

            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_salesmenNew", sParameters)

            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same shape as salesmenCommission, bound to spr_mst_commission_salesmen_acc.
    ''' </summary>
    Public Function salesmenCommissionAcc(ByVal dateFrom As String, ByVal dateTo As String, ByVal user_code As String, ByVal user_type As String)
        Try
            Dim sParameters(3) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            sParameters(2) = New SqlParameter("@user_code", user_code)
            sParameters(3) = New SqlParameter("@user_type", user_type)

            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_salesmen_acc", sParameters)

            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same call as salesmenCommissionAcc. Leaving out Convert.ToString changes nothing, because
    ''' the arguments are already strings.
    ''' </summary>
    Public Function salesmenCommissionAcc2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal user_code As String, ByVal user_type As String)
        Try
            Dim sParameters(3) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sParameters(2) = New SqlParameter("@user_code", user_code)
            sParameters(3) = New SqlParameter("@user_type", user_type)

            Dim DsData As DataSet
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_salesmen_acc", sParameters)

            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Returns the maintenance care commission report for the converted date range. Like the other
    ''' care, tech and mgr report readers, it takes the bounds as strings and passes them through
    ''' InvertDateMonth first.
    ''' </summary>
    Public Function careCommission(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_care", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Warranty variant of careCommission. It rethrows without fccException logging.
    ''' </summary>
    Public Function careCommissionWarranty(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_care_wty", sParameters)
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Total care report from spr_mst_commission_maintenance_tot_care, with the same date handling.
    ''' </summary>
    Public Function careCommissionTot(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_tot_care", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Technician report. It declares DataSet as its return type, so typed callers need no cast.
    ''' </summary>
    Public Function techCommission(ByVal dateFrom As String, ByVal dateTo As String) As DataSet
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_tech", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Technician warranty report, same date handling as techCommission.
    ''' </summary>
    Public Function techCommissionWarranty(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_tech_wty", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Technician total report from spr_mst_commission_maintenance_tot_tech.
    ''' </summary>
    Public Function techCommissiontot(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_tot_tech", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Manager report from spr_mst_commission_maintenance_mgr, with the same
    ''' string-to-InvertDateMonth conversion.
    ''' </summary>
    Public Function mgrCommission(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_mgr", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Takes DateTime values and binds them directly, so the parameters reach the procedure as
    ''' datetime without InvertDateMonth. Callers pass real dates, not strings.
    ''' </summary>
    Public Function mgrCommissionWarranty(ByVal dateFrom As DateTime, ByVal dateTo As DateTime)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", dateFrom)
            sParameters(1) = New SqlParameter("@toDate", dateTo)

            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_mgr_wty", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Manager total report, declared As DataSet.
    ''' </summary>
    Public Function mgrCommissiontot(ByVal dateFrom As String, ByVal dateTo As String) As DataSet
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_tot_mgr", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Runs spr_mst_commission_maintenance_FillCareTbl as a non-query and returns the row count
    ''' ADO.NET reports. That count is -1 when the procedure turns counts off, so 0 or -1 alone does
    ''' not signal failure; errors arrive as exceptions.
    ''' </summary>
    Public Function careCommissionNew(ByVal dateFrom As String, ByVal dateTo As String) As Integer
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillCareTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Same call as careCommissionNew. With no declared return type, the count reaches callers as
    ''' an Object.
    ''' </summary>
    Public Function careCommissionNew2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillCareTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Runs the care warranty fill procedure with the converted date range and returns its reported
    ''' row count.
    ''' </summary>
    Public Function careCommissionWarrantyNew(ByVal dateFrom As String, ByVal dateTo As String) As Integer
        Try
            Dim strSQL As String
            strSQL = ""
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillCareWtyTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Same call as careCommissionWarrantyNew.
    ''' </summary>
    Public Function careCommissionWarrantyNew2008(ByVal dateFrom As String, ByVal dateTo As String) As Integer
        Try
            Dim strSQL As String
            strSQL = ""
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillCareWtyTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Runs the technician fill procedure with the converted date range and returns its reported
    ''' row count.
    ''' </summary>
    Public Function techCommissionNew(ByVal dateFrom As String, ByVal dateTo As String) As Integer
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillTechTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same call as techCommissionNew.
    ''' </summary>
    Public Function techCommissionNew2008(ByVal dateFrom As String, ByVal dateTo As String) As Integer
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillTechTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Runs the technician warranty fill procedure. Unlike the care fills, it logs through
    ''' fccException before rethrowing.
    ''' </summary>
    Public Function techCommissionWarrantyNew(ByVal dateFrom As String, ByVal dateTo As String) As Integer
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillTechWtyTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Same call as techCommissionWarrantyNew, but the count is returned as Object because no type
    ''' is declared.
    ''' </summary>
    Public Function techCommissionWarrantyNew2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillTechWtyTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Runs the manager fill procedure with the converted date range. The count is returned as
    ''' Object.
    ''' </summary>
    Public Function mgrCommissionNew(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillMgrTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Same call as mgrCommissionNew.
    ''' </summary>
    Public Function mgrCommissionNew2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillMgrTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Takes DateTime values and turns each into text with CStr before InvertDateMonth. CStr
    ''' formats dates by the current culture, so the string the procedure gets depends on the
    ''' culture the request runs under.
    ''' </summary>
    Public Function mgrCommissionWarrantyNew(ByVal dateFrom As DateTime, ByVal dateTo As DateTime)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(CStr(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(CStr(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillMgrWtyTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Same call as mgrCommissionWarrantyNew.
    ''' </summary>
    Public Function mgrCommissionWarrantyNew2008(ByVal dateFrom As DateTime, ByVal dateTo As DateTime)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(CStr(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(CStr(dateTo)))
            Dim nValue As Integer
            nValue = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_maintenance_FillMgrWtyTbl", sParameters)
            Return nValue
        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Showroom commission report from spr_mst_commission_showrooms, with converted date strings.
    ''' </summary>
    Public Function showRoomCommission(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_showrooms", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same call as showRoomCommission.
    ''' </summary>
    Public Function showRoomCommission2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_showrooms", sParameters)
            Return DsData

        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Reads spr_mst_commission_showrooms_New with converted date strings and rethrows without
    ''' logging.
    ''' </summary>
    Public Function ShowRoomCommissionNew(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_showrooms_New", sParameters)
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Same call as ShowRoomCommissionNew.
    ''' </summary>
    Public Function ShowRoomCommissionNew2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_showrooms_New", sParameters)
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Reads spr_mst_commission_showrooms_Others with the bounds converted by InvertDateMonth.
    ''' </summary>
    Public Function ShowRoomCommissionOthers(ByVal dateFrom As String, ByVal dateTo As String) As DataSet
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateFrom)))
            sParameters(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(Convert.ToString(dateTo)))
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_showrooms_Others", sParameters)
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Unlike ShowRoomCommissionOthers, binds dateFrom and dateTo unchanged. Callers must pass
    ''' strings already in the form the procedure accepts. Moving a caller between the two methods
    ''' changes how its date text is read.
    ''' </summary>
    Public Function ShowRoomCommissionOthers2008(ByVal dateFrom As String, ByVal dateTo As String) As DataSet
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", dateFrom)
            sParameters(1) = New SqlParameter("@toDate", dateTo)
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_showrooms_Others", sParameters)
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Reads spr_mst_commission_showrooms_OthersApp with the date strings bound unchanged, like
    ''' ShowRoomCommissionOthers2008.
    ''' </summary>
    Public Function ShowRoomCommissionOthersApp2008(ByVal dateFrom As String, ByVal dateTo As String) As DataSet
        Try
            Dim sParameters(1) As SqlParameter
            sParameters(0) = New SqlParameter("@fromDate", dateFrom)
            sParameters(1) = New SqlParameter("@toDate", dateTo)
            Dim DsData As DataSet

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_showrooms_OthersApp", sParameters)
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Reads from the table-valued function udf_getServiceCommission for the date range and adds
    ''' each location's name and target figures. Inner joins drop commission rows whose location has
    ''' no tbl_mst_location row, or no tbl_mst_target row with cat_code '02'. A location with
    ''' several such target rows appears once per row.
    ''' </summary>
    Public Function ServiceCommissionOthers2008(ByVal dateFrom As String, ByVal dateTo As String) As DataSet
        Try
            Dim DsData As DataSet
            Dim strSql As String
            strSql = "select loc_name,actor,netQty,netPrice,totalnetQtyW,commValue,tar.[min],tar.[target],tar.[target2],tar.[target3],tar.ASP"
            ' The bounds are placed into the function call as quoted literals with doubled quotes,
            ' so SQL Server converts them to whatever the function's parameters expect.
            strSql = strSql & " from udf_getServiceCommission('" & Replace(dateFrom, "'", "''") & "','" & Replace(dateTo, "'", "''") & "') comm "
            strSql = strSql & " inner Join"
            strSql = strSql & " tbl_mst_location loc on loc.loc_code=comm.loc_code"
            strSql = strSql & " inner join tbl_mst_target tar on comm.loc_code=tar.loc_code"
            strSql = strSql & " where tar.cat_code='02' "

            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Calls spr_mst_commission_showrooms_Total with no parameters, so the result depends only on
    ''' the procedure and current table contents.
    ''' </summary>
    Public Function ShowRoomCommissionTotal() As DataSet
        Try
            Dim DsData As DataSet


            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_showrooms_Total")
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Same call as ShowRoomCommissionTotal.
    ''' </summary>
    Public Function ShowRoomCommissionTotal2008() As DataSet
        Try
            Dim DsData As DataSet


            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_commission_showrooms_Total")
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of view_Calc_Comm_foreach_user. The columns follow the view definition,
    ''' so code reading them by name depends on that view.
    ''' </summary>
    Public Function ShowRoomCommissionForEachUser2008() As DataSet
        Try
            Dim DsData As DataSet
            Dim strSQL As String
            strSQL = "select * from view_Calc_Comm_foreach_user"
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of view_Calc_Comm_foreach_user_total.
    ''' </summary>
    Public Function ShowRoomCommissionForEachUserTotal2008() As DataSet
        Try
            Dim DsData As DataSet
            Dim strSQL As String
            strSQL = "select * from view_Calc_Comm_foreach_user_total"
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of view_Calc_Comm_foreach_userApp.
    ''' </summary>
    Public Function ShowRoomCommissionForEachUserApp2008() As DataSet
        Try
            Dim DsData As DataSet
            Dim strSQL As String
            strSQL = "select * from view_Calc_Comm_foreach_userApp"
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of view_Calc_Comm_foreach_user_totalApp.
    ''' </summary>
    Public Function ShowRoomCommissionForEachUserTotalApp2008() As DataSet
        Try
            Dim DsData As DataSet
            Dim strSQL As String
            strSQL = "select * from view_Calc_Comm_foreach_user_totalApp"
            DsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return DsData

        Catch exp As Exception
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Lists the categories with invoice lines between two days, one row per category, ordered by
    ''' cat_code. Style 103 is SQL Server's day/month/four-digit-year format, so dateFrom and dateTo
    ''' must be written day first. Rows whose model has brand_code '00' are left out.
    ''' </summary>
    Public Function ShowroomSalesCategory(ByVal dateFrom As String, ByVal dateTo As String) As DataSet

        Try
            Dim strQuery As String
            strQuery = ""
            ' Converting trn_dt to style-103 text and back drops the time of day, so BETWEEN
            ' compares whole days and includes every invoice on the dateTo day. Without it, an
            ' invoice after midnight on the last day would fall outside the range.
            strQuery &= "select cat_desc , " & _
          " c.cat_code from tbl_sal_invoice_hdr h " & _
          "inner join tbl_sal_invoice_det d on (d.inv_no = h.inv_no ) " & _
          "inner join tbl_gen_category c on c.cat_code = d.cat_code " & _
          "inner join tbl_mst_model m on m.model_code = d.model_code " & _
          "where convert(datetime,convert(varchar(10),trn_dt,103),103) between convert(datetime,'" & Replace(dateFrom, "'", "''") & "',103) and convert(datetime,'" & Replace(dateTo, "'", "''") & "',103)  " & _
          "and m.brand_code <> '00' " & _
          "group by cat_desc  , c.cat_code " & _
          "order by c.cat_code "

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)
        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Lists category and brand pairs sold between two days, one row per pair, ordered by category
    ''' then brand code. The dates use the same style-103 whole-day comparison as
    ''' ShowroomSalesCategory. The inner join to tbl_mst_brand drops models whose brand_code has no
    ''' brand row.
    ''' </summary>
    Public Function ShowroomSalesBrand(ByVal dateFrom As String, ByVal dateTo As String, Optional ByVal cat_code As String = "") As DataSet

        Try
            Dim strQuery As String
            strQuery = ""
            strQuery &= "select cat_desc ," & _
          " b.brand_name from tbl_sal_invoice_hdr h " & _
          "inner join tbl_sal_invoice_det d on d.inv_no = h.inv_no " & _
          "inner join tbl_mst_model m on m.model_code = d.model_code " & _
          "inner join tbl_gen_category c on c.cat_code = d.cat_code " & _
          "inner join tbl_mst_brand b on b.brand_code = m.brand_code " & _
          "where convert(datetime,convert(varchar(10),trn_dt,103),103) between convert(datetime,'" & Replace(dateFrom, "'", "''") & "',103) and convert(datetime,'" & Replace(dateTo, "'", "''") & "',103)  " & _
          "and b.brand_code <> '00'"
            ' The category filter goes in before GROUP BY. An empty cat_code, the default, keeps
            ' every category.
            If cat_code <> "" Then
                strQuery &= "and c.cat_code ='" & Replace(cat_code, "'", "''") & "' "
            End If

            ' Grouping also by brand_code keeps brands that share a name as separate rows.
            strQuery &= "group by cat_desc  , c.cat_code , b.brand_code , b.brand_name " & _
          "order by c.cat_code , b.brand_code "

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)
        Catch exp As Exception
            Dim objfccEx As New fccException
            objfccEx.GetErrorMessage(exp, exp.Message)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Reads the tbl_mst_ranges rows of type 'ShUserTypeComm' and renames description, range1 and
    ''' given_value to user_type, user_count and given_perc. Callers use those aliases as column
    ''' names.
    ''' </summary>
    Public Function getShowroomUserCommPerc() As DataSet
        Try

            Dim strSQL As String
            strSQL = "select description user_type, range1 user_count , given_value given_perc"
            strSQL += " from tbl_mst_ranges where type_code = 'ShUserTypeComm' "
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch exp As Exception
            Dim objfccEx As New fccException
            Dim msg_s As String = " listind user type for active user records "
            objfccEx.GetErrorMessage(exp, msg_s)
            Throw exp
        End Try
    End Function


    ''' <summary>
    ''' Opens a login log row for user_code, with login_dt set to the server's current time, and
    ''' returns the insert's row count. The new row's id comes back through log_id for a later
    ''' LogoutUserUpdate.
    ''' </summary>
    Public Function LoginUserInsert(ByVal user_code As String, ByRef log_id As String) As Integer
        Try
            Dim nResult As Integer
            Dim strQuery As String
            Dim ds As DataSet
            strQuery = ""
            ' The batch declares @max_no and computes max(log_id)+1 on the server just before the
            ' insert. On an empty table isnull gives 0, so the first id is 1.
            strQuery &= "declare @max_no as integer "
            strQuery &= "select @max_no = isnull(max(log_id),0) + 1 from tbl_mst_user_log "
            strQuery &= "insert into tbl_mst_user_log "
            strQuery &= "(log_id,user_code,login_dt) "
            strQuery &= "values(@max_no , '" & Replace(user_code, "'", "''") & "' , getdate()) "

            Dim sqlstr_getmaxno As String = ""
            ' This separate query repeats the max+1 expression to tell the caller the id. With a
            ' highest log_id of 41 it returns 42, and the insert that runs next also uses 42 when
            ' no other row is added in between. It must run before the insert; run after, it would
            ' return 43.
            sqlstr_getmaxno = "select isnull(max(log_id), 0) + 1 log_id from tbl_mst_user_log "
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sqlstr_getmaxno)
            ' Under Option Strict Off the numeric column value is converted to String for the
            ' ByRef log_id.
            log_id = ds.Tables(0).Rows(0).Item("log_id")

            nResult = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)
            Return nResult
        Catch exp As Exception
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Stamps logout_dt with the server time on the log row matching both user_code and log_id.
    ''' Returns the number of rows updated, which is 0 when no row matches, for example a log_id
    ''' that belongs to another user.
    ''' </summary>
    Public Function LogoutUserUpdate(ByVal user_code As String, ByVal log_id As String) As Integer
        Try
            Dim nResult As Integer
            Dim strQuery As String
            strQuery = ""
            strQuery &= "update tbl_mst_user_log "
            strQuery &= "set logout_dt = getdate() "
            strQuery &= "where user_code = '" & Replace(user_code, "'", "''") & "' "
            ' log_id is compared as a quoted string, and SQL Server converts it to the column's
            ' numeric type for the comparison.
            strQuery &= "and log_id = '" & Replace(log_id, "'", "''") & "' "
            nResult = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)
            Return nResult
        Catch exp As Exception
            Throw exp
        End Try
    End Function

#End Region

End Class
