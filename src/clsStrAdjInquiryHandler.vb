' Backs an adjustment inquiry: it lists locations, searches adjustments, and reads one
' adjustment's header and detail lines for display or printing. Header data comes back through
' stored-procedure output parameters into the structAdjHdrDetail structure. Detail lines and
' locations come back as open SqlDataReaders, which the caller must close. Each method takes its
' connection string from the application setting named by the session value "DBConnection", and
' passes any error to fccException.GetErrorMessage with a label before rethrowing it.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Configuration

''' <summary>
''' Its methods are instance members, so callers create an object first. The class keeps no fields,
''' so one object can serve any number of calls.
''' </summary>
Public Class clsStrAdjInquiryHandler

    ''' <summary>
    ''' Reads every detail line of one adjustment by number, across all locations, with warranty and
    ''' stock data added for printing.
    ''' </summary>
    Public Function GetAdjNoDetailsPrint(ByVal strAdjustmentNo As String) As System.Data.SqlClient.SqlDataReader

        Try
            Dim objRecReader As SqlDataReader
            Dim strSql As String = "SELECT AD.cat_code, AD.mobile_slno, AD.stk_code, AD.model_code, "
            ' Each added column is a scalar subquery run per line. A serial with no warranty row
            ' yields NULL, while a serial with more than one row makes SQL Server fail the whole
            ' query.
            strSql = strSql & "(SELECT w.mobile_type FROM tbl_gen_warranty AS w WHERE w.mobile_slno=AD.mobile_slno) mobile_type, "
            ' The description is looked up only among active stock rows, so an inactive item comes
            ' back with a NULL descp.
            strSql = strSql & " (SELECT stk_desc FROM tbl_mst_stock WHERE stk_code=AD.stk_code AND active='Y') descp, AD.loc_code, "
            ' Warranty is DATEDIFF in months, which counts month boundaries crossed. A start late
            ' in one month and an end early in the next give 1, because the days are ignored.
            strSql = strSql & "DATEDIFF(mm,(SELECT w.wty_start_dt FROM tbl_gen_warranty AS w WHERE w.mobile_slno=AD.mobile_slno), "
            strSql = strSql & "(SELECT w.wty_end_dt FROM tbl_gen_warranty AS w WHERE w.mobile_slno=AD.mobile_slno)) warranty, "
            strSql = strSql & "AD.qty FROM tbl_str_adjustment_det AD WHERE(AD.adj_no = @strAdjustmentNo)"

            ' The reader is returned open, so whoever consumes it must close it to release the
            ' connection.
            objRecReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, New SqlParameter("@strAdjustmentNo", strAdjustmentNo))
            Return objRecReader

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Getting Adjustment inquiry number details for print ")
            Throw ex
        End Try

    End Function

    Public Function GetLocationReader() As SqlDataReader

        Try
            Dim strSql As String

            ' Returns only active locations of type G or W. Sorting loc_type in descending order
            ' puts W locations before G, and each group is ordered by code.
            strSql = "SELECT loc_code, loc_name, loc_type FROM tbl_mst_location WHERE loc_type IN ('G','W') AND active='Y' order by loc_type desc, loc_code"
            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Location listing in adjustment inquiry ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Passes eight filters to spr_adj_inq_search and returns its result set.
    ''' </summary>
    Public Function GetAdjInqSrhResult(ByVal userCode As String, ByVal rolename As String, ByVal strAdjustmentNo As String, ByVal strAdjType As String, ByVal strDateFrom As String, ByVal strDateTo As String, ByVal strMobileSlno As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strLocation As String) As DataSet

        Dim objAuth As Security.com.security.arch.AuthorizationManager = New Security.com.security.arch.AuthorizationManager

        Try

            Dim objParam(7) As SqlParameter
            Dim objDs As DataSet

            objParam(0) = New SqlParameter("@strAdjustmentNo", strAdjustmentNo)
            objParam(1) = New SqlParameter("@strAdjType", strAdjType)
            ' CDate parses the date strings under the current culture, and they are sent on as
            ' yyyy-MM-dd text. An empty or unparsable string raises InvalidCastException, which is
            ' logged and rethrown, so callers must supply both dates.
            objParam(2) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            objParam(3) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))
            objParam(4) = New SqlParameter("@strMobileSlno", strMobileSlno)
            objParam(5) = New SqlParameter("@strStockCode", strStockCode)
            objParam(6) = New SqlParameter("@strModelCode", strModelCode)
            objParam(7) = New SqlParameter("@strLocation", strLocation)

            objDs = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_adj_inq_search", objParam)

            Return objDs

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Adjustment inquiry Search result listing ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Calls spr_Get_adj_hdr_details with an adjustment number and a location, then reads five
    ''' output parameters. No result set is used.
    ''' </summary>
    Public Function GetAdjHdrDetail(ByVal strAdjustmentNo As String, ByVal strLocation As String) As structAdjHdrDetail

        Try
            Dim objParam(6) As SqlParameter

            objParam(0) = New SqlParameter("@strAdjustmentNo", strAdjustmentNo)
            objParam(1) = New SqlParameter("@strLocation", strLocation)
            ' The sizes given to the output parameters cap what comes back: two characters of
            ' category, ten of date text, 250 of remarks and one of type.
            objParam(2) = New SqlParameter("@recCount", SqlDbType.BigInt)
            objParam(2).Direction = ParameterDirection.Output
            objParam(3) = New SqlParameter("@cat_code", SqlDbType.VarChar, 2)
            objParam(3).Direction = ParameterDirection.Output
            objParam(4) = New SqlParameter("@trn_dt", SqlDbType.VarChar, 10)
            objParam(4).Direction = ParameterDirection.Output
            objParam(5) = New SqlParameter("@strRemarks", SqlDbType.VarChar, 250)
            objParam(5).Direction = ParameterDirection.Output
            objParam(6) = New SqlParameter("@strAdjType", SqlDbType.Char, 1)
            objParam(6).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_adj_hdr_details", objParam)

            ' The fields are set on the function's own return variable, which is returned at End
            ' Function. strCreatedBy and strLocCode are never set here.
            With GetAdjHdrDetail
                ' The count arrives as BigInt. CInt throws if the value is DBNull or exceeds the
                ' Integer range.
                .intRecordCount = CInt(objParam(2).Value)
                .strCatCode = objParam(3).Value.ToString
                .strTrnDate = objParam(4).Value.ToString
                .strRemarks = objParam(5).Value.ToString
                ' Only the first character of the returned text is kept.
                .strAdjType = CType(objParam(6).Value.ToString, Char)
            End With

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Adjustment inquiry header details listing ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Print version of GetAdjHdrDetail: it has no location input and calls a different procedure,
    ''' spr_adj_hdr_details. Its two extra outputs, creator and location code, let it fill all seven
    ''' structure fields.
    ''' </summary>
    Public Function GetAdjHdrPrint(ByVal strAdjustmentNo As String) As structAdjHdrDetail

        Try
            Dim objParam(7) As SqlParameter

            objParam(0) = New SqlParameter("@strAdjustmentNo", strAdjustmentNo)
            objParam(1) = New SqlParameter("@recCount", SqlDbType.BigInt)
            objParam(1).Direction = ParameterDirection.Output
            objParam(2) = New SqlParameter("@cat_code", SqlDbType.VarChar, 2)
            objParam(2).Direction = ParameterDirection.Output
            objParam(3) = New SqlParameter("@trn_dt", SqlDbType.VarChar, 10)
            objParam(3).Direction = ParameterDirection.Output
            objParam(4) = New SqlParameter("@strRemarks", SqlDbType.VarChar, 250)
            objParam(4).Direction = ParameterDirection.Output
            objParam(5) = New SqlParameter("@strAdjType", SqlDbType.Char, 1)
            objParam(5).Direction = ParameterDirection.Output
            objParam(6) = New SqlParameter("@strCreatedBy", SqlDbType.Char, 15)
            objParam(6).Direction = ParameterDirection.Output
            objParam(7) = New SqlParameter("@strLocCode", SqlDbType.Char, 50)
            objParam(7).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_adj_hdr_details", objParam)

            With GetAdjHdrPrint
                .intRecordCount = CInt(objParam(1).Value)
                .strCatCode = objParam(2).Value.ToString
                .strTrnDate = objParam(3).Value.ToString
                .strRemarks = objParam(4).Value.ToString
                .strAdjType = CType(objParam(5).Value.ToString, Char)
                .strCreatedBy = objParam(6).Value.ToString
                .strLocCode = objParam(7).Value.ToString
            End With

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Adjustment inquiry header details listing for print ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the detail lines for one adjustment at one location and category from
    ''' spr_Get_adj_no_details, as an open reader the caller must close.
    ''' </summary>
    Public Function GetAdjNoDetails(ByVal strAdjustmentNo As String, ByVal strLocation As String, ByVal cat_code As String) As System.Data.SqlClient.SqlDataReader

        Try
            Dim objParam(2) As SqlParameter
            objParam(0) = New SqlParameter("@strAdjustmentNo", strAdjustmentNo)
            objParam(1) = New SqlParameter("@strLocation", strLocation)
            objParam(2) = New SqlParameter("@cat_code", cat_code)
            Dim objRecReader As SqlDataReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_adj_no_details", objParam)
            Return objRecReader

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Getting Adjustment inquiry number details ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Holds one adjustment header as read from output parameters. Being a structure, it is copied
    ''' on return and on assignment.
    ''' </summary>
    Structure structAdjHdrDetail
        Public intRecordCount As Integer
        Public strCatCode As String
        Public strTrnDate As String
        Public strAdjType As Char
        Public strRemarks As String
        Public strCreatedBy As String
        Public strLocCode As String
    End Structure

End Class
