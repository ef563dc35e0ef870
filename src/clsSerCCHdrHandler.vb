Imports System
Imports System.Data.SqlClient
Imports System.Data
Imports System.Configuration
''' <summary>
''' Reads and writes rows of tbl_ser_cc_hdr, keyed by order number. Every method takes its
''' connection string from the app setting whose key is held in the session entry DBConnection, so
''' each call needs a live web request with that session value set.
''' </summary>
Public Class clsSerCCHdrHandler

#Region "InsertData"
    ''' <summary>
    ''' Sends the header fields, plus one question code and its feedback, to spr_Insert_tbl_ser_cc
    ''' in a single call. Returns True when the procedure reports a nonzero row count.
    ''' </summary>
    Public Function InsertData(ByVal objDClass As clsSerCCHdr, ByVal sQuesCode As String, ByVal sQuesFeedback As String) As Boolean
        ' An upper bound of 10 gives eleven slots, indexes 0 to 10, one for each procedure
        ' parameter.
        Dim params(10) As SqlParameter

        Try

            params(0) = New SqlParameter("@ord_no", objDClass.ord_no)
            params(1) = New SqlParameter("@trn_dt", objDClass.trn_dt)
            params(2) = New SqlParameter("@custm_code", objDClass.custm_code)
            params(3) = New SqlParameter("@cross_sel_access", objDClass.cross_sel_access)
            params(4) = New SqlParameter("@cross_sel_model", objDClass.cross_sel_model)
            params(5) = New SqlParameter("@cross_sel_atchmt", objDClass.cross_sel_atchmt)
            params(6) = New SqlParameter("@cross_sel_remarks", objDClass.cross_sel_remarks)
            params(7) = New SqlParameter("@loc_code", objDClass.loc_code)
            params(8) = New SqlParameter("@user_code", objDClass.user_code)
            params(9) = New SqlParameter("@quest_code", sQuesCode)
            params(10) = New SqlParameter("@quest_feedback", sQuesFeedback)

            Dim iRowAffected As Integer

            iRowAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_ser_cc", params)

            ' The Integer converts to Boolean: 0 gives False, and any other count gives True,
            ' including the -1 that ADO.NET reports when row counting is off.
            If iRowAffected Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' The exception and a context label go to fccException.GetErrorMessage, and then the
            ' same exception is rethrown, so the caller still sees the failure.
            Dim theError As New fccException
            Dim strMessage As String

            strMessage = "InsertData"
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try

    End Function
#End Region
#Region "CheckExist"
    ''' <summary>
    ''' Returns how many header rows carry the given order number, so 0 means none. A Nothing order
    ''' number is sent as an empty string, so the call counts rows with an empty ord_no instead of
    ''' failing.
    ''' </summary>
    Public Function CheckExist(ByVal sOrdNo As String) As Integer
        Dim strSQL As String
        Dim iCount As Integer


        strSQL = "SELECT COUNT(*) FROM tbl_ser_cc_hdr WHERE ord_no=@ord_no"
        Dim param As New SqlParameter("@ord_no", If(sOrdNo, ""))
        ' The scalar COUNT comes back as an Object and is converted implicitly to Integer.
        iCount = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, param)


        Return iCount

    End Function
#End Region
#Region " LoadData "
    ''' <summary>
    ''' Fills the passed object in place from the header row whose ord_no equals the object's
    ''' current ord_no. It returns True whenever the query runs, even if no row matched; in that
    ''' case the object is left untouched.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsSerCCHdr) As Boolean
        Dim strSQL As String
        Dim sKey As String
        sKey = objClassData.ord_no
        Dim params() As SqlParameter
        ReDim params(0)
        Try

            strSQL = "SELECT ord_no,trn_dt,custm_code,cross_sel_access,cross_sel_model,cross_sel_atchmt,cross_sel_remarks,loc_code,user_code FROM tbl_ser_cc_hdr" _
                & " WHERE ord_no = '" + Replace(sKey, "'", "''") + "'"

            ' The whole SELECT is handed to the stored procedure sp_ResSelect as its only
            ' parameter, @strSQL.
            params(0) = New SqlParameter("@strSQL", strSQL)

            Dim dr As SqlDataReader
            dr = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", params)
            Try
            ' Only the first row is read. A second row with the same ord_no would be ignored.
            If dr.Read() Then
                objClassData.ord_no = dr.Item("ord_no")
                objClassData.trn_dt = dr.Item("trn_dt")
                objClassData.custm_code = dr.Item("custm_code")
                objClassData.cross_sel_access = dr.Item("cross_sel_access")
                objClassData.cross_sel_model = dr.Item("cross_sel_model")
                objClassData.cross_sel_atchmt = dr.Item("cross_sel_atchmt")
                objClassData.cross_sel_remarks = dr.Item("cross_sel_remarks")
                objClassData.loc_code = dr.Item("loc_code")
                objClassData.user_code = dr.Item("user_code")
            End If
            Finally
                ' Finally closes the reader even when a field assignment throws, before the outer
                ' Catch rethrows.
                dr.Close()
            End Try
            Return True
        Catch ex As Exception
            Dim theError As New fccException
            Dim strMessage As String

            strMessage = "InsertData"
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try

    End Function
#End Region
End Class
