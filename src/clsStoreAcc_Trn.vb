' Runs the store's stock movements against SQL Server: transfers between locations, stock
' adjustments, accessory and unit receipts, and the validation lookups behind each of them. Every
' method builds its own SqlParameter array and makes a single SqlHelper call. The connection
' string is found by reading the session value "DBConnection" and using it as the key into
' AppSettings, so every call needs a live HttpContext with that session entry. Item lists go in as
' single strings, such as the comma-joined list that GetModelAcc builds. Results come back through
' output parameters copied into the structures declared below, or as a DataSet or an open
' SqlDataReader. The class keeps no fields, and nothing here makes a caller run a Validate method
' before the matching Generate method.
Imports System.Web

Public Class clsStoreAcc_Trn
    Public Structure StructStrAdjResult
        ''' <summary>
        ''' The three result strings are copied from VarChar output parameters with ToString, so a
        ''' NULL output from the procedure arrives here as an empty string rather than Nothing.
        ''' </summary>
        Dim strMobileSrNoResult As String
        Dim strStockCodesResult As String
        Dim strQtyResult As String
        Dim strAdjNo As String
    End Structure
    ''' <summary>
    ''' Result of a transfer call, filled from the output parameters of the transfer procedures. The
    ''' shape of strTransferNo depends on the method that filled it.
    ''' </summary>
    Public Structure StructStrTransResult
        Dim strMobileSrNoResult As String
        Dim strStockCodesResult As String
        Dim strQtyResult As String
        Dim strTransferNo As String
    End Structure
    ''' <summary>
    ''' Header fields of one transfer, filled by GetTransferNoHdrInfo from output parameters of
    ''' spr_GetTransferNo_hdr_info.
    ''' </summary>
    Public Structure structStrTransferNoDetail
        ''' <summary>
        ''' This field is typed Date despite its str prefix. It is filled with CDate, so it never
        ''' holds text.
        ''' </summary>
        Dim strTrn_dt As Date
        Dim strDriverName As String
        Dim strRemarks As String
        Dim strLocation As String
        Dim strIssueLocationName As String
        Dim strReceiveLocationName As String
        Dim strUserName As String
    End Structure
    ''' <summary>
    ''' Returns the DataSet produced by spr_check_serial_spare for a serial number and stock code
    ''' pair. Any tables and columns come from the procedure alone, and this method does not inspect
    ''' them.
    ''' </summary>
    Public Function CheckSpareSerial(ByVal serial As String, ByVal stk_Code As String) As DataSet
        Try
            ' Dim params(1) declares the upper bound, so the array holds two parameters, indexes 0
            ' and 1. The same rule sizes every array in this class.
            Dim params(1) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@mobile_slno", serial)
            params(1) = New SqlClient.SqlParameter("@stk_code", stk_Code)

            ' AppSettings is indexed by the text stored in the session, not by a fixed key. If the
            ' session has no "DBConnection" entry, ToString on Nothing throws before any database
            ' work starts.
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_check_serial_spare", params)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks a serial number through spr_str_check_spare_serial without a stock code. The
    ''' procedure's result sets are returned unchanged as a DataSet.
    ''' </summary>
    Public Function CheckSpareSerialInLocation(ByVal serial As String) As DataSet
        Try
            Dim params(0) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@mobile_slno", serial)

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_str_check_spare_serial", params)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches the header of one transfer in a single ExecuteNonQuery. Only the transfer number
    ''' goes in; the seven header values come back as output parameters rather than as a result set.
    ''' </summary>
    Public Function GetTransferNoHdrInfo(ByVal strTransNo As String) As structStrTransferNoDetail
        Try
            ' Eight parameters: index 0 is the input transfer number, and indexes 1 to 7 are
            ' outputs. Their positions must match the param(n) reads after the call.
            Dim param(7) As SqlClient.SqlParameter
            param(0) = New SqlClient.SqlParameter("@strTransNo", strTransNo)
            ' This output is DateTime rather than VarChar, which is why its value goes through
            ' CDate below and not ToString.
            param(1) = New SqlClient.SqlParameter("@strTrn_dt", SqlDbType.DateTime)
            param(1).Direction = ParameterDirection.Output
            ' For a VarChar output, Size caps what ADO.NET hands back. A driver name longer than
            ' 50 characters would come back cut to 50.
            param(2) = New SqlClient.SqlParameter("@strDriverName", SqlDbType.VarChar, 50)
            param(2).Direction = ParameterDirection.Output
            param(3) = New SqlClient.SqlParameter("@strRemarks", SqlDbType.VarChar, 250)
            param(3).Direction = ParameterDirection.Output
            param(4) = New SqlClient.SqlParameter("@strLocation", SqlDbType.VarChar, 50)
            param(4).Direction = ParameterDirection.Output
            ' The issue location name gets 250 characters while the receive location name below
            ' gets 50. Each field keeps its own limit, so they are not interchangeable.
            param(5) = New SqlClient.SqlParameter("@strIssueLocationName", SqlDbType.VarChar, 250)
            param(5).Direction = ParameterDirection.Output
            param(6) = New SqlClient.SqlParameter("@strReceiveLocationName", SqlDbType.VarChar, 50)
            param(6).Direction = ParameterDirection.Output
            param(7) = New SqlClient.SqlParameter("@strUserName", SqlDbType.VarChar, 50)
            param(7).Direction = ParameterDirection.Output

            ' Output values are set only after ExecuteNonQuery returns. Reading param(n).Value
            ' before this call would give Nothing.
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_GetTransferNo_hdr_info", param)

            Dim sttrans As New structStrTransferNoDetail
            ' When the procedure leaves @strTrn_dt NULL, the value is DBNull and CDate throws
            ' InvalidCastException. The catch block below reports it and rethrows, so no partial
            ' structure is returned.
            sttrans.strTrn_dt = CDate(param(1).Value)
            ' DBNull.Value.ToString gives an empty string, so a transfer without a driver produces
            ' "" here instead of raising an error.
            sttrans.strDriverName = param(2).Value.ToString
            sttrans.strRemarks = param(3).Value.ToString
            sttrans.strLocation = param(4).Value.ToString
            sttrans.strIssueLocationName = param(5).Value.ToString
            sttrans.strReceiveLocationName = param(6).Value.ToString
            sttrans.strUserName = param(7).Value.ToString
            Return sttrans
        Catch ex As Exception
            ' The exception goes with a context message to fccException.GetErrorMessage, and then
            ' the original exception is thrown again to the caller.
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "in getting transfer number header information from clsStoreAcc_Trn")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open SqlDataReader over the lines of spr_GetTransferNo_details. The caller owns
    ''' the reader and must close it. Until then, its connection stays in use.
    ''' </summary>
    Public Function GetTransferNoDetails(ByVal strTransNo As String) As SqlClient.SqlDataReader
        Try
            Dim param(0) As SqlClient.SqlParameter
            param(0) = New SqlClient.SqlParameter("@strTransNo", strTransNo)

            Dim reader As SqlClient.SqlDataReader
            reader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_GetTransferNo_details", param)
            Return reader

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "in getting transfer number details information from clsStoreAcc_Trn")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Overwrites the remarks column of tbl_str_transfer_hdr for a transfer number with inline SQL
    ''' instead of a stored procedure. The method returns nothing, so the caller cannot tell how
    ''' many rows changed.
    ''' </summary>
    Public Sub UpdateRemarkTransfer(ByVal strTransNo As String, ByVal strRemark As String)
        Try

            Dim sql As String
            ' Values are bound through @remarks and @trf_no rather than joined into the SQL text,
            ' so quotes in a remark do not alter the statement. Every header row with that trf_no
            ' receives the same remark.
            sql = "update tbl_str_transfer_hdr set remarks=@remarks where trf_no=@trf_no"

            Dim params(1) As SqlClient.SqlParameter
            ' If(x, "") replaces a Nothing argument with an empty string. A null remark therefore
            ' clears the column to empty text rather than to NULL, and a null transfer number
            ' matches only rows whose trf_no is empty.
            params(0) = New SqlClient.SqlParameter("@remarks", If(strRemark, ""))
            params(1) = New SqlClient.SqlParameter("@trf_no", If(strTransNo, ""))

            Dim reader As SqlClient.SqlDataReader
            ' The UPDATE is sent through ExecuteReader; it runs when the reader is created. The
            ' reader is kept only in this local and is not returned.
            reader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, params)

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "in getting transfer number details information from clsStoreAcc_Trn")
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Creates a transfer through spr_Generate_transferNo. The item lists, locations, driver,
    ''' remarks and yearly sequence value are passed as strings. The procedure returns the transfer
    ''' number and three result lists through output parameters, and the method packs them into a
    ''' StructStrTransResult.
    ''' </summary>
    Public Function GenerateTransferNo(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strMobileType As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strDriverCode As String, ByVal strIssueLocCode As String, ByVal strReceiveLocCode As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal userType As String) As clsStoreAcc_Trn.StructStrTransResult
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim catHandler As New clsCategoryMasterHandler
            ' Sixteen parameters: indexes 0 to 10 and 15 are inputs, and 11 to 14 are outputs. For
            ' a stored procedure call, SqlClient binds by parameter name, so @strYearlySn sitting
            ' after the outputs does not change how it is matched.
            Dim params(15) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strMobileTypes", strMobileType)
            params(2) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(3) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(4) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(5) = New SqlClient.SqlParameter("@strDriverCode", strDriverCode)
            params(6) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            params(7) = New SqlClient.SqlParameter("@strReceiveLocCode", strReceiveLocCode)
            params(8) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(9) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            ' The category condition is computed for the given user type before the call and sent
            ' as @catCode. Its exact content comes from clsCategoryMasterHandler, not from this
            ' class.
            params(10) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            ' Each result list can return up to 4000 characters. Anything longer that the
            ' procedure writes is cut to that size when it is read back.
            params(11) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(11).Direction = ParameterDirection.Output
            params(12) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(12).Direction = ParameterDirection.Output
            params(13) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 4000)
            params(13).Direction = ParameterDirection.Output
            ' The generated transfer number is capped at 10 characters by this Size.
            params(14) = New SqlClient.SqlParameter("@strTransferNo", SqlDbType.VarChar, 10)
            params(14).Direction = ParameterDirection.Output
            params(15) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)

            Dim blnError As Integer

            ' The integer that SqlHelper.ExecuteNonQuery returns decides which branch follows.
            ' Only the value 2 is treated specially; any other count, including 0 or -1, takes the
            ' branch that reads the outputs.
            blnError = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_transferNo", params)
            Dim structOut As New StructStrTransResult
            ' When the call reports exactly 2, the output parameters are ignored. The caller gets
            ' three empty lists and the transfer number "-2", which it must test for before using
            ' strTransferNo.
            If (blnError = 2) Then

                structOut.strMobileSrNoResult = ""
                structOut.strStockCodesResult = ""
                structOut.strQtyResult = ""
                structOut.strTransferNo = "-2"


                Return structOut
            Else

                ' Outputs are read only on this branch, and ToString turns any NULL output into an
                ' empty string. For example, if the procedure sets @strTransferNo but leaves
                ' @strQtyResult NULL, the caller gets the number with strQtyResult = "".
                structOut.strMobileSrNoResult = params(11).Value.ToString()
                structOut.strStockCodesResult = params(12).Value.ToString()
                structOut.strQtyResult = params(13).Value.ToString()
                structOut.strTransferNo = params(14).Value.ToString()


                Return structOut
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Works like GenerateTransferNo, with the same sixteen parameters, the same treatment of a
    ''' return value of 2, and the same mapping of outputs. Only the procedure differs:
    ''' spr_Generate_transferNo_with_serial_spare.
    ''' </summary>
    Public Function GenerateTransferNoWithSerialSpare(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strMobileType As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strDriverCode As String, ByVal strIssueLocCode As String, ByVal strReceiveLocCode As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal userType As String) As clsStoreAcc_Trn.StructStrTransResult
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim catHandler As New clsCategoryMasterHandler
            Dim params(15) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strMobileTypes", strMobileType)
            params(2) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(3) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(4) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(5) = New SqlClient.SqlParameter("@strDriverCode", strDriverCode)
            params(6) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            params(7) = New SqlClient.SqlParameter("@strReceiveLocCode", strReceiveLocCode)
            params(8) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(9) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            params(10) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            params(11) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(11).Direction = ParameterDirection.Output
            params(12) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(12).Direction = ParameterDirection.Output
            params(13) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 4000)
            params(13).Direction = ParameterDirection.Output
            params(14) = New SqlClient.SqlParameter("@strTransferNo", SqlDbType.VarChar, 10)
            params(14).Direction = ParameterDirection.Output
            params(15) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)

            Dim blnError As Integer

            ' The square brackets are SQL Server's quoted-identifier form. They name the same
            ' procedure as the unbracketed spelling.
            blnError = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_Generate_transferNo_with_serial_spare]", params)
            Dim structOut As New StructStrTransResult
            If (blnError = 2) Then

                structOut.strMobileSrNoResult = ""
                structOut.strStockCodesResult = ""
                structOut.strQtyResult = ""
                structOut.strTransferNo = "-2"


                Return structOut
            Else

                structOut.strMobileSrNoResult = params(11).Value.ToString()
                structOut.strStockCodesResult = params(12).Value.ToString()
                structOut.strQtyResult = params(13).Value.ToString()
                structOut.strTransferNo = params(14).Value.ToString()


                Return structOut
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Adds second issue and receive location codes and a spare serial list to the
    ''' GenerateTransferNo parameter set, and calls spr_Generate_transferNo3thParty_with_serials.
    ''' Results are mapped the same way, including the "-2" result when the call returns 2.
    ''' </summary>
    Public Function GenerateTransferNo3thPartyWithSpareSerials(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strMobileType As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strDriverCode As String, ByVal strIssueLocCode As String, ByVal strReceiveLocCode As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal strIssueLocCode1 As String, ByVal strReceiveLocCode1 As String, ByVal userType As String, ByVal spareSerials As String) As clsStoreAcc_Trn.StructStrTransResult
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim catHandler As New clsCategoryMasterHandler
            ' Nineteen parameters (indexes 0 to 18). The outputs stay at 11 to 14, so the result
            ' mapping below matches the other transfer methods index for index.
            Dim params(18) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strMobileTypes", strMobileType)
            params(2) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(3) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(4) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(5) = New SqlClient.SqlParameter("@strDriverCode", strDriverCode)
            params(6) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            params(7) = New SqlClient.SqlParameter("@strReceiveLocCode", strReceiveLocCode)
            params(8) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(9) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            params(10) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            params(11) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(11).Direction = ParameterDirection.Output
            params(12) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(12).Direction = ParameterDirection.Output
            params(13) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 4000)
            params(13).Direction = ParameterDirection.Output
            params(14) = New SqlClient.SqlParameter("@strTransferNo", SqlDbType.VarChar, 10)
            params(14).Direction = ParameterDirection.Output
            params(15) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)
            ' The second pair of location codes is passed alongside the first, not in its place.
            ' Both pairs reach the procedure.
            params(16) = New SqlClient.SqlParameter("@strIssueLocCode1", strIssueLocCode1)
            params(17) = New SqlClient.SqlParameter("@strReceiveLocCode1", strReceiveLocCode1)
            ' The spare serials travel as one string under @strSpareSerialNos, separate from the
            ' mobile serial list in @strMobileSerialNos.
            params(18) = New SqlClient.SqlParameter("@strSpareSerialNos", spareSerials)

            Dim blnError As Integer
            blnError = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_transferNo3thParty_with_serials", params)
            Dim structOut As New StructStrTransResult
            If (blnError = 2) Then

                structOut.strMobileSrNoResult = ""
                structOut.strStockCodesResult = ""
                structOut.strQtyResult = ""
                structOut.strTransferNo = "-2"


                Return structOut
            Else

                structOut.strMobileSrNoResult = params(11).Value.ToString()
                structOut.strStockCodesResult = params(12).Value.ToString()
                structOut.strQtyResult = params(13).Value.ToString()
                structOut.strTransferNo = params(14).Value.ToString()


                Return structOut
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function






    ''' <summary>
    ''' Same as GenerateTransferNo3thPartyWithSpareSerials without the spare serial list: eighteen
    ''' parameters to spr_Generate_transferNo3thParty. Outputs and the return value of 2 are handled
    ''' the same way. Another overload of this name with six arguments appears further down and
    ''' returns a reader instead.
    ''' </summary>
    Public Function GenerateTransferNo3thParty(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strMobileType As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strDriverCode As String, ByVal strIssueLocCode As String, ByVal strReceiveLocCode As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal strIssueLocCode1 As String, ByVal strReceiveLocCode1 As String, ByVal userType As String) As clsStoreAcc_Trn.StructStrTransResult
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim catHandler As New clsCategoryMasterHandler
            Dim params(17) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strMobileTypes", strMobileType)
            params(2) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(3) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(4) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(5) = New SqlClient.SqlParameter("@strDriverCode", strDriverCode)
            params(6) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            params(7) = New SqlClient.SqlParameter("@strReceiveLocCode", strReceiveLocCode)
            params(8) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(9) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            params(10) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            params(11) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(11).Direction = ParameterDirection.Output
            params(12) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(12).Direction = ParameterDirection.Output
            params(13) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 4000)
            params(13).Direction = ParameterDirection.Output
            params(14) = New SqlClient.SqlParameter("@strTransferNo", SqlDbType.VarChar, 10)
            params(14).Direction = ParameterDirection.Output
            params(15) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)
            ' Indexes 16 and 17 carry the second issue and receive location codes. They sit after
            ' @strYearlySn, and matching is by parameter name.
            params(16) = New SqlClient.SqlParameter("@strIssueLocCode1", strIssueLocCode1)
            params(17) = New SqlClient.SqlParameter("@strReceiveLocCode1", strReceiveLocCode1)
            Dim blnError As Integer
            blnError = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_transferNo3thParty", params)
            Dim structOut As New StructStrTransResult
            If (blnError = 2) Then

                structOut.strMobileSrNoResult = ""
                structOut.strStockCodesResult = ""
                structOut.strQtyResult = ""
                structOut.strTransferNo = "-2"


                Return structOut
            Else

                structOut.strMobileSrNoResult = params(11).Value.ToString()
                structOut.strStockCodesResult = params(12).Value.ToString()
                structOut.strQtyResult = params(13).Value.ToString()
                structOut.strTransferNo = params(14).Value.ToString()


                Return structOut
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Identical in arguments and result handling to GenerateTransferNo, but the work goes to
    ''' spr_Generate_transferNoByTrnNo. Any difference in behaviour lies in that procedure.
    ''' </summary>
    Public Function GenerateTransferNoByTrnNo(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strMobileType As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strDriverCode As String, ByVal strIssueLocCode As String, ByVal strReceiveLocCode As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal userType As String) As clsStoreAcc_Trn.StructStrTransResult
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim catHandler As New clsCategoryMasterHandler
            Dim params(15) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strMobileTypes", strMobileType)
            params(2) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(3) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(4) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(5) = New SqlClient.SqlParameter("@strDriverCode", strDriverCode)
            params(6) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            params(7) = New SqlClient.SqlParameter("@strReceiveLocCode", strReceiveLocCode)
            params(8) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(9) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            params(10) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            params(11) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(11).Direction = ParameterDirection.Output
            params(12) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(12).Direction = ParameterDirection.Output
            params(13) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 4000)
            params(13).Direction = ParameterDirection.Output
            params(14) = New SqlClient.SqlParameter("@strTransferNo", SqlDbType.VarChar, 10)
            params(14).Direction = ParameterDirection.Output
            params(15) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)

            Dim blnError As Integer
            ' A return value of 2 again short-circuits to the "-2" result below. Any other value
            ' reads the four outputs.
            blnError = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_transferNoByTrnNo", params)
            Dim structOut As New StructStrTransResult
            If (blnError = 2) Then

                structOut.strMobileSrNoResult = ""
                structOut.strStockCodesResult = ""
                structOut.strQtyResult = ""
                structOut.strTransferNo = "-2"


                Return structOut
            Else

                structOut.strMobileSrNoResult = params(11).Value.ToString()
                structOut.strStockCodesResult = params(12).Value.ToString()
                structOut.strQtyResult = params(13).Value.ToString()
                structOut.strTransferNo = params(14).Value.ToString()


                Return structOut
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates a transfer together with an accessory list (strAccCodes and strAccQtys) through
    ''' spr_Generate_transferNoWithAcc. This method does not look at the ExecuteNonQuery return
    ''' value, so it never produces the "-2" result; it always reads the outputs.
    ''' </summary>
    Public Function GenerateTransferNoWithAcc(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strMobileType As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strDriverCode As String, ByVal strIssueLocCode As String, ByVal strReceiveLocCode As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal strAccCodes As String, ByVal strAccQtys As String, ByVal userType As String) As clsStoreAcc_Trn.StructStrTransResult
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim catHandler As New clsCategoryMasterHandler
            Dim params(18) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strMobileTypes", strMobileType)
            params(2) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(3) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(4) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(5) = New SqlClient.SqlParameter("@strDriverCode", strDriverCode)
            params(6) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            params(7) = New SqlClient.SqlParameter("@strReceiveLocCode", strReceiveLocCode)
            params(8) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(9) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            params(10) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            params(11) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(11).Direction = ParameterDirection.Output
            params(12) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(12).Direction = ParameterDirection.Output
            params(13) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 4000)
            params(13).Direction = ParameterDirection.Output
            params(14) = New SqlClient.SqlParameter("@strTransferNo", SqlDbType.VarChar, 10)
            params(14).Direction = ParameterDirection.Output
            params(15) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)
            ' The accessory codes and their quantities are separate strings. Their entries are
            ' expected to line up by position, as the pair returned by GetModelAcc does.
            params(16) = New SqlClient.SqlParameter("@strAccCodes", strAccCodes)
            params(17) = New SqlClient.SqlParameter("@strAccQtys", strAccQtys)
            ' A second output, @strReceiptNo, limited to 10 characters like the transfer number.
            ' It is returned to the caller only by being joined into strTransferNo below.
            params(18) = New SqlClient.SqlParameter("@strReceiptNo", SqlDbType.VarChar, 10)
            params(18).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_transferNoWithAcc", params)
            Dim structOut As New StructStrTransResult
            structOut.strMobileSrNoResult = params(11).Value.ToString()
            structOut.strStockCodesResult = params(12).Value.ToString()
            structOut.strQtyResult = params(13).Value.ToString()
            ' Both numbers come back in one field. For a transfer number T and receipt number R,
            ' strTransferNo is "T,R". If the procedure leaves the receipt NULL, the result ends in
            ' a bare comma, "T,". Callers split on the comma to get each part.
            structOut.strTransferNo = params(14).Value.ToString() + "," + params(18).Value.ToString()
            Return structOut
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GenerateTransferNoWithAccTransfer(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strMobileType As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strDriverCode As String, ByVal strIssueLocCode As String, ByVal strReceiveLocCode As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal strAccCodes As String, ByVal strAccQtys As String, ByVal userType As String) As clsStoreAcc_Trn.StructStrTransResult
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim catHandler As New clsCategoryMasterHandler
            Dim params(18) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strMobileTypes", strMobileType)
            params(2) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(3) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(4) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(5) = New SqlClient.SqlParameter("@strDriverCode", strDriverCode)
            params(6) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            params(7) = New SqlClient.SqlParameter("@strReceiveLocCode", strReceiveLocCode)
            params(8) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(9) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            params(10) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            params(11) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(11).Direction = ParameterDirection.Output
            params(12) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(12).Direction = ParameterDirection.Output
            params(13) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 4000)
            params(13).Direction = ParameterDirection.Output
            params(14) = New SqlClient.SqlParameter("@strTransferNo", SqlDbType.VarChar, 10)
            params(14).Direction = ParameterDirection.Output
            params(15) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)
            params(16) = New SqlClient.SqlParameter("@strAccCodes", strAccCodes)
            params(17) = New SqlClient.SqlParameter("@strAccQtys", strAccQtys)
            ' The second output is another transfer number, capped at 10 characters. It is
            ' appended to the first below.
            params(18) = New SqlClient.SqlParameter("@strTransferNoAuto", SqlDbType.VarChar, 10)
            params(18).Direction = ParameterDirection.Output

            Dim blnError As Integer

            blnError = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_transferNoWithAccTransfer", params)
            Dim structOut As New StructStrTransResult
            ' Unlike GenerateTransferNoWithAcc, this method checks the return value. A count of 2
            ' gives "-2" with no comma-joined second number.
            If (blnError = 2) Then

                structOut.strMobileSrNoResult = ""
                structOut.strStockCodesResult = ""
                structOut.strQtyResult = ""
                structOut.strTransferNo = "-2"


                Return structOut
            Else


                structOut.strMobileSrNoResult = params(11).Value.ToString()
                structOut.strStockCodesResult = params(12).Value.ToString()
                structOut.strQtyResult = params(13).Value.ToString()
                ' Joined as "first,second" in the same way as GenerateTransferNoWithAcc. A NULL
                ' @strTransferNoAuto leaves a trailing comma.
                structOut.strTransferNo = params(14).Value.ToString() + "," + params(18).Value.ToString()
                Return structOut
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'to get the model accessories for mobile transfer
    Public Function GetModelAcc(ByVal mobileSN As String, ByRef qtys As String) As String

        ' Builds the accessory list for one mobile serial number. The list is returned as a
        ' comma-joined string of stock codes, and a matching string of quantities goes out through
        ' the ByRef argument.
        Try
            'To get the table where mobiles with its model, product and warranty from tbl_gen_warranty
            Dim sql As String
            ' The serial is resolved to its model through tbl_gen_warranty, then joined to
            ' tbl_model_acc on model_code. A serial with no warranty row, or a model with no
            ' accessories, yields no rows. Because there is no DISTINCT here, a serial that
            ' appears in several warranty rows repeats its accessory codes.
            sql = "select tbl_model_acc.stk_code from tbl_gen_warranty inner join tbl_model_acc on tbl_gen_warranty.model_code=tbl_model_acc.model_code where mobile_slno=@mobile_slno"

            Dim params(0) As SqlClient.SqlParameter
            ' A Nothing serial is sent as an empty string, which matches only warranty rows whose
            ' mobile_slno is empty.
            params(0) = New SqlClient.SqlParameter("@mobile_slno", If(mobileSN, ""))

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, params)

            Dim acc As String = ""
            Dim accQty As String = ""
            Dim tmpStock As String
            Dim i As Integer
            ' Each row adds one code to acc and one "1" to accQty. For rows A, B and C the method
            ' returns "A,B,C" and sets qtys to "1,1,1". With no rows, both stay empty and the loop
            ' body never runs.
            For i = 0 To ds.Tables(0).Rows.Count - 1
                tmpStock = ds.Tables(0).Rows(i).Item(0).ToString
                If (Trim(accQty) = "") Then
                    accQty = "1"
                Else
                    accQty = accQty + ",1"
                End If
                If (Trim(acc) = "") Then
                    acc = tmpStock
                Else
                    acc = acc + "," + tmpStock
                End If
            Next i


            ' qtys is written only on success. If the query throws, the caller's variable keeps
            ' whatever it held before the call.
            qtys = accQty
            Return acc

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    'to get the model accessories for mobile transfer
    Public Function GetModelAccByModel(ByVal modelCode As String, ByRef qtys As String) As String

        ' Builds the same pair of strings as GetModelAcc, but starts from a stock code instead of
        ' a serial number. The argument named modelCode is compared with tbl_mst_stock.stk_code,
        ' and the model is found through that stock row.
        Try
            Dim sql As String
            ' DISTINCT removes repeats when several tbl_mst_stock rows share a model. Each
            ' accessory code therefore appears once, with quantity 1.
            sql = "select distinct tbl_model_acc.stk_code from tbl_model_acc inner join tbl_mst_stock on tbl_model_acc.model_code = tbl_mst_stock.model_code where  tbl_mst_stock.stk_code=@stk_code"

            Dim params(0) As SqlClient.SqlParameter
            ' Nothing becomes an empty string, so the query then matches only a stock row whose
            ' stk_code is empty.
            params(0) = New SqlClient.SqlParameter("@stk_code", If(modelCode, ""))

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, params)

            Dim acc As String = ""
            Dim accQty As String = ""
            Dim tmpStock As String
            Dim i As Integer
            ' Same joining rule as in GetModelAcc: two accessory rows X and Y give "X,Y" and qtys
            ' "1,1". With no rows, both strings are empty.
            For i = 0 To ds.Tables(0).Rows.Count - 1
                tmpStock = ds.Tables(0).Rows(i).Item(0).ToString
                If (Trim(accQty) = "") Then
                    accQty = "1"
                Else
                    accQty = accQty + ",1"
                End If
                If (Trim(acc) = "") Then
                    acc = tmpStock
                Else
                    acc = acc + "," + tmpStock
                End If
            Next i


            qtys = accQty
            Return acc

        Catch ex As Exception
            Throw ex

        End Try


    End Function

    'FOR PARTNER USED PHONE

    Public Function GenerateTransferNoUsedPhone( _
    ByVal strMobileSerialNos As String, ByVal strMobileType As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strIssueLocCode As String, _
    ByVal strLocCode As String, ByVal strUserCode As String) As String

        ' Records a used-phone transfer through spr_GenerateUsedPhoneTransfer and returns only the
        ' generated transfer number. Unlike the other transfer methods, no result lists, category
        ' condition or receive location are involved.
        Try
            ' Eight parameters: seven inputs and, at index 7, the output transfer number of up to
            ' 10 characters.
            Dim params(7) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strMobileTypes", strMobileType)
            params(2) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)
            params(3) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(4) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            params(5) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(6) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            params(7) = New SqlClient.SqlParameter("@strTransferNo", SqlDbType.VarChar, 10)
            params(7).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_GenerateUsedPhoneTransfer", params)

            ' Returns the output as text, so a NULL transfer number from the procedure becomes an
            ' empty string rather than Nothing.
            Return params(7).Value.ToString

        Catch ex As Exception
            Throw ex

        End Try

    End Function


    ' to generate adjustment  no.  
    Public Function GenerateAdjustmentNo(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strWtyData As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strAdjType As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String) As clsStoreAcc_Trn.StructStrAdjResult
        ' Creates an adjustment through spr_Generate_AdjustmentNo. The serial list, the warranty
        ' data string, the stock codes, quantities and adjustment type are sent in. The three
        ' result lists and the adjustment number are copied into a StructStrAdjResult.
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try
            ' Twelve parameters: inputs at 0 to 7 and outputs at 8 to 11. The output indexes here
            ' differ from the transfer methods, where they sit at 11 to 14.
            Dim params(11) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strWtyData", strWtyData)
            params(2) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(3) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(4) = New SqlClient.SqlParameter("@strAdjType", strAdjType)
            params(5) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(6) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(7) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            params(8) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(8).Direction = ParameterDirection.Output
            params(9) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(9).Direction = ParameterDirection.Output
            params(10) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 4000)
            params(10).Direction = ParameterDirection.Output
            ' The adjustment number output is capped at 10 characters, like the transfer and
            ' receipt numbers.
            params(11) = New SqlClient.SqlParameter("@strAdjustNo", SqlDbType.VarChar, 10)
            params(11).Direction = ParameterDirection.Output

            ' The return value of ExecuteNonQuery is not used here, so there is no "-2" path. The
            ' outputs are always read.
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_AdjustmentNo", params)
            Dim structOut As New StructStrAdjResult
            ' Each output goes through ToString, so NULL results come back as empty strings in the
            ' structure.
            structOut.strMobileSrNoResult = params(8).Value.ToString()
            structOut.strStockCodesResult = params(9).Value.ToString()
            structOut.strQtyResult = params(10).Value.ToString()
            structOut.strAdjNo = params(11).Value.ToString()
            Return structOut

        Catch ex As Exception
            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Same parameters, output indexes and result mapping as GenerateAdjustmentNo. Only the
    ''' procedure differs: spr_Generate_AdjustmentNo_stolen.
    ''' </summary>
    Public Function GenerateAdjustmentNoStolen(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strWtyData As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strAdjType As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String) As clsStoreAcc_Trn.StructStrAdjResult
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try
            Dim params(11) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strWtyData", strWtyData)
            params(2) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(3) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(4) = New SqlClient.SqlParameter("@strAdjType", strAdjType)
            params(5) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(6) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(7) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            params(8) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(8).Direction = ParameterDirection.Output
            params(9) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(9).Direction = ParameterDirection.Output
            params(10) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 4000)
            params(10).Direction = ParameterDirection.Output
            params(11) = New SqlClient.SqlParameter("@strAdjustNo", SqlDbType.VarChar, 10)
            params(11).Direction = ParameterDirection.Output

            ' Any special handling for this kind of adjustment lives in the procedure. The .NET
            ' side is identical to GenerateAdjustmentNo.
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_AdjustmentNo_stolen", params)
            Dim structOut As New StructStrAdjResult
            structOut.strMobileSrNoResult = params(8).Value.ToString()
            structOut.strStockCodesResult = params(9).Value.ToString()
            structOut.strQtyResult = params(10).Value.ToString()
            structOut.strAdjNo = params(11).Value.ToString()
            Return structOut

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    'To validate accessory receipt data
    Public Function ValidateAccReceiptData(ByVal userCode As String, ByVal rolename As String, ByVal strStockCodes As String, ByVal userType As String) As String
        ' Checks an accessory receipt's stock codes against the user type's category condition
        ' through spr_Validate_acc_receipt_data. It returns the procedure's single text result.
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try
            Dim catHandler As New clsCategoryMasterHandler
            ' Three parameters: the stock list and category condition in, and the result string
            ' out.
            Dim params(2) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(1) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            ' This result buffer holds 6000 characters, larger than the 4000 used by the transfer
            ' outputs, so a longer list of codes can come back before it is cut.
            params(2) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 6000)
            params(2).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Validate_acc_receipt_data", params)

            ' A NULL result becomes an empty string through ToString. The caller receives text in
            ' either case.
            Return params(2).Value.ToString

        Catch ex As Exception
            Throw ex

        End Try

    End Function


    'ADDED ON 29 DEC 2007
    'FUNCTION TO VALIDATE UNIT RECEIPT DATA
    Public Function ValidateUnitReceiptData(ByVal userCode As String, ByVal rolename As String, ByVal strStockCodes As String) As String
        ' Checks unit receipt data through spr_Validate_unit_receipt_data and returns its text
        ' result. No category condition is sent, unlike ValidateAccReceiptData.
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim params(1) As SqlClient.SqlParameter

            ' The argument is named strStockCodes but is bound to @strModelCodes, so the procedure
            ' reads it as a list of model codes.
            params(0) = New SqlClient.SqlParameter("@strModelCodes", strStockCodes)
            ' The output buffer is 6000 characters, the same limit as the accessory receipt check.
            params(1) = New SqlClient.SqlParameter("@strModelCodesResult", SqlDbType.VarChar, 6000)
            params(1).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Validate_unit_receipt_data", params)

            Return params(1).Value.ToString

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Validates a transfer before it is generated by calling spr_Validate_transfer_data with the
    ''' serials, stock codes, quantities and both location codes. It has no As clause, so its
    ''' declared type is Object; the value it returns is a StructStrTransResult, which callers
    ''' convert back.
    ''' </summary>
    Public Function ValidateStrTransferData( _
     ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strLocationCode As String, ByVal strLocCodeDest As String)

        Try

            ' Nine parameters: inputs at 0 to 4 and outputs at 5 to 8. The outputs sit at
            ' different indexes than in the Generate methods.
            Dim params(8) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(2) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(3) = New SqlClient.SqlParameter("@strLocationCode", strLocationCode)
            params(4) = New SqlClient.SqlParameter("@strLocCodeDest", strLocCodeDest)

            params(5) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(5).Direction = ParameterDirection.Output
            params(6) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(6).Direction = ParameterDirection.Output
            ' The quantity result buffer is only 1000 characters here, against 4000 for the serial
            ' and stock code results.
            params(7) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 1000)
            params(7).Direction = ParameterDirection.Output
            ' The procedure's error flag comes back as VarChar text, not as an integer, and it is
            ' not the ExecuteNonQuery return value that the Generate methods compare with 2.
            params(8) = New SqlClient.SqlParameter("@blnError", SqlDbType.VarChar, 10)
            params(8).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Validate_transfer_data", params)

            Dim structOut As New StructStrTransResult
            structOut.strMobileSrNoResult = params(5).Value.ToString()
            structOut.strStockCodesResult = params(6).Value.ToString()
            structOut.strQtyResult = params(7).Value.ToString()
            ' The error flag text is placed in strTransferNo, so after this call that field holds
            ' the validation flag and not a transfer number.
            structOut.strTransferNo = params(8).Value.ToString()
            Return structOut

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    Public Function ValidateStrAdjData( _
     ByVal strMobileSerialNos As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strAdjType As String, ByVal strLocationCode As String) As StructStrAdjResult

        Try

            Dim params(8) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(2) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(3) = New SqlClient.SqlParameter("@strAdjType", strAdjType)
            params(4) = New SqlClient.SqlParameter("@strLocationCode", strLocationCode)

            params(5) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(5).Direction = ParameterDirection.Output
            params(6) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(6).Direction = ParameterDirection.Output
            params(7) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 1000)
            params(7).Direction = ParameterDirection.Output
            params(8) = New SqlClient.SqlParameter("@blnError", SqlDbType.VarChar, 10)
            params(8).Direction = ParameterDirection.Output

            ' Only the output parameters carry the outcome. The ExecuteNonQuery return value is
            ' discarded.
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Validate_adj_data", params)

            Dim structOut As New StructStrAdjResult
            structOut.strMobileSrNoResult = params(5).Value.ToString()
            structOut.strStockCodesResult = params(6).Value.ToString()
            structOut.strQtyResult = params(7).Value.ToString()
            ' strAdjNo holds the validation flag here and not an adjustment number. It is
            ' NULL-safe through ToString.
            structOut.strAdjNo = params(8).Value.ToString()
            Return structOut

        Catch ex As Exception
            Throw ex

        End Try

    End Function
    Public Function ValidateStrAdjDataStolen( _
     ByVal strMobileSerialNos As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strAdjType As String, ByVal strLocationCode As String) As StructStrAdjResult

        Try

            Dim params(8) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            params(1) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(2) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(3) = New SqlClient.SqlParameter("@strAdjType", strAdjType)
            params(4) = New SqlClient.SqlParameter("@strLocationCode", strLocationCode)

            params(5) = New SqlClient.SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            params(5).Direction = ParameterDirection.Output
            params(6) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            params(6).Direction = ParameterDirection.Output
            params(7) = New SqlClient.SqlParameter("@strQtyResult", SqlDbType.VarChar, 1000)
            params(7).Direction = ParameterDirection.Output
            params(8) = New SqlClient.SqlParameter("@blnError", SqlDbType.VarChar, 10)
            params(8).Direction = ParameterDirection.Output

            ' Uses the same 4000 and 1000 character output limits as ValidateStrAdjData.
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Validate_adj_data_stolen", params)

            Dim structOut As New StructStrAdjResult
            structOut.strMobileSrNoResult = params(5).Value.ToString()
            structOut.strStockCodesResult = params(6).Value.ToString()
            structOut.strQtyResult = params(7).Value.ToString()
            structOut.strAdjNo = params(8).Value.ToString()
            Return structOut

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    'to get Adjustment mobile data for preview 
    Public Function GetStrAdjMobileData(ByVal userCode As String, ByVal rolename As String, ByVal strMobileData As String, ByVal strWarrantyData As String, ByVal userType As String) As SqlClient.SqlDataReader
        ' Returns an open reader over spr_Get_adj_mobile_data for previewing the mobiles in an
        ' adjustment. The mobile data, warranty data and the category condition for the user type
        ' are passed in. The caller must close the reader.
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try
            Dim catHandler As New clsCategoryMasterHandler
            Dim params(2) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strMobileData", strMobileData)
            'add on 7 may 08 for special approach
            params(1) = New SqlClient.SqlParameter("@strWarrantyData", strWarrantyData)
            ' The category condition is evaluated before the reader is opened. An exception from
            ' getCategoryConstraintsCond is rethrown before any database call is made.
            params(2) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))

            Dim reader As SqlClient.SqlDataReader
            ' ExecuteReader is used instead of ExecuteDataset, so rows are streamed to the caller,
            ' not buffered here.
            reader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_adj_mobile_data", params)

            Return reader

        Catch ex As Exception
            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Returns an open reader over spr_Get_trans_mobile_data for a transfer preview. No category
    ''' condition is applied. The caller owns the reader and must close it.
    ''' </summary>
    Public Function GetStrTransMobileData(ByVal strMobileData As String) As SqlClient.SqlDataReader
        Try
            Dim params(0) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strMobileData", strMobileData)

            Dim reader As SqlClient.SqlDataReader
            reader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_trans_mobile_data", params)

            Return reader

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "in getting the data for displaying preview of transfer mobile data from clsStoreAcc_Trn")
            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Returns True when tbl_str_transfer_det has no line for the serial that goes from or to
    ''' location G073, and False when at least one such line exists.
    ''' </summary>
    Public Function IsNotTransfer(ByVal mobileSlno As String) As Boolean
        Dim ds As DataSet
        Try
            Dim sql As String
            ' The location code is a literal in the SQL text. Only the serial is a bound
            ' parameter, so checking another location means changing this string.
            sql = "select *"
            sql = sql + " from tbl_str_transfer_det "
            ' The OR is in parentheses so that the serial filter applies to both location tests.
            ' Without them, every row to that location would match regardless of serial.
            sql = sql + " where mobile_slno=@mobile_slno and (from_loc_code ='G073' or to_loc_code ='G073')"

            Dim params(0) As SqlClient.SqlParameter
            ' A Nothing serial becomes an empty string, so the query looks for lines with an empty
            ' mobile_slno.
            params(0) = New SqlClient.SqlParameter("@mobile_slno", If(mobileSlno, ""))

            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, params)

            ' Only the row count matters; select * fetches whole rows, but no column is read.
            If ds.Tables(0).Rows.Count > 0 Then
                Return False
            End If
            ' With no matching rows, including for a serial that was never transferred, the method
            ' returns True.
            Return True
        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "in getting the data for displaying preview of transfer mobile data from clsStoreAcc_Trn")
            Throw ex
        End Try
    End Function
    'to get the data for validation of accessories and spare parts during add item into grid
    Public Function GetAccessoriesValidateData(ByVal userCode As String, ByVal rolename As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal userType As String) As SqlClient.SqlDataReader
        ' Returns an open reader from spr_Get_acc_valid_data for checking accessories and spares
        ' as they are added to a grid. Stock codes and quantities go in as parallel strings,
        ' together with the category condition.
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim catHandler As New clsCategoryMasterHandler

            Dim params(2) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(1) = New SqlClient.SqlParameter("@strQtys", strQtys)
            ' The third parameter here is @catCode. GetAccessoriesValidateDataWithCheckQty calls
            ' the same procedure but sends @srcLoc in this slot.
            params(2) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))


            Dim reader As SqlClient.SqlDataReader
            ' The caller must read and close this reader. The method returns without closing it.
            reader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_acc_valid_data", params)

            Return reader

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "during validation of accessories & spares data from clsStoreAcc_Trn")
            Throw ex

        End Try

    End Function
    Public Function GetAccessoriesValidateDataWithSerial(ByVal userCode As String, ByVal rolename As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal userType As String, ByVal strSerials As String) As SqlClient.SqlDataReader
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim catHandler As New clsCategoryMasterHandler

            Dim params(3) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(1) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(2) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            ' Serials are passed as a single string beside the stock codes and quantities, in the
            ' same position-based style.
            params(3) = New SqlClient.SqlParameter("@strSerials", strSerials)

            Dim reader As SqlClient.SqlDataReader
            reader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_acc_valid_data_with_serial", params)

            Return reader

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "during validation of accessories & spares data from clsStoreAcc_Trn")
            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' This GenerateTransferNo3thParty takes six arguments and is told apart from the
    ''' sixteen-argument method only by its parameter list. It sends the same four parameters to the
    ''' same procedure as GetAccessoriesValidateDataWithSerial, spr_Get_acc_valid_data_with_serial,
    ''' and returns that reader, not a StructStrTransResult.
    ''' </summary>
    Public Function GenerateTransferNo3thParty(ByVal userCode As String, ByVal rolename As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal userType As String, ByVal strSerials As String) As SqlClient.SqlDataReader
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim catHandler As New clsCategoryMasterHandler

            Dim params(3) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(1) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(2) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            params(3) = New SqlClient.SqlParameter("@strSerials", strSerials)

            Dim reader As SqlClient.SqlDataReader
            ' The procedure and parameters match GetAccessoriesValidateDataWithSerial exactly, so
            ' for the same input both methods return the same rows.
            reader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_acc_valid_data_with_serial", params)

            Return reader

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "during validation of accessories & spares data from clsStoreAcc_Trn")
            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Calls spr_Get_acc_valid_data with the stock codes, quantities and a source location code. No
    ''' category condition is sent, unlike GetAccessoriesValidateData. The reader is returned open
    ''' for the caller to close.
    ''' </summary>
    Public Function GetAccessoriesValidateDataWithCheckQty(ByVal userCode As String, ByVal rolename As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal srcLoc As String) As SqlClient.SqlDataReader
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try

            Dim params(2) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(1) = New SqlClient.SqlParameter("@strQtys", strQtys)
            ' @srcLoc takes the slot that @catCode fills in GetAccessoriesValidateData. The
            ' procedure receives a location here instead of a category condition.
            params(2) = New SqlClient.SqlParameter("@srcLoc", srcLoc)


            Dim reader As SqlClient.SqlDataReader
            reader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_acc_valid_data", params)

            Return reader

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "during validation of accessories & spares data from clsStoreAcc_Trn")
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns every row of the tempError table as a DataSet. There are no parameters and no
    ''' filter, so the result is whatever that table holds at the moment of the call.
    ''' </summary>
    Public Function GetAccessoriesUnValidateData() As DataSet
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try
            Dim ds As DataSet
            Dim sql As String = ""

            ' The query has no WHERE clause, so rows are not tied to the current user, session or
            ' location.
            sql = " select * from tempError"

            ' This call uses the SqlHelper.ExecuteDataset overload without parameters, because the
            ' inline SQL has nothing to bind.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql)

            Return ds

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "during validation of accessories & spares data from clsStoreAcc_Trn")
            Throw ex

        End Try

    End Function

    'to get the datareader for validation of unit during add item into grid
    Public Function GetUnitValidateData(ByVal userCode As String, ByVal rolename As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal userType As String) As SqlClient.SqlDataReader
        ' Returns an open reader from spr_Get_unit_valid_data for checking units as they are added
        ' to a grid. The codes, quantities and category condition are passed in, and the caller
        ' closes the reader.
        Dim mngr As New Security.com.security.arch.AuthorizationManager()

        Try
            'getting caregory constrains condition
            Dim catHandler As New clsCategoryMasterHandler

            Dim params(2) As SqlClient.SqlParameter

            ' As in ValidateUnitReceiptData, the list named strStockCodes is bound to
            ' @strModelCodes.
            params(0) = New SqlClient.SqlParameter("@strModelCodes", strStockCodes)
            params(1) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(2) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))

            Dim reader As SqlClient.SqlDataReader
            reader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_unit_valid_data", params)

            Return reader

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "during validation of accessories & spares data from clsStoreAcc_Trn")
            Throw ex

        End Try

    End Function


    'to generate accessory receipt no.
    Public Function GenerateAccReceiptNo(ByVal userCode As String, ByVal rolename As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String) As String

        ' Creates an accessory receipt through spr_Generate_acc_receipt and returns the receipt
        ' number as text. Unlike the validation methods, no category condition is sent.
        Try
            Dim params(5) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(1) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(2) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(3) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(4) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            ' The receipt number output is capped at 10 characters.
            params(5) = New SqlClient.SqlParameter("@strReceiptNo", SqlDbType.VarChar, 10)
            params(5).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_acc_receipt", params)

            ' A NULL receipt number comes back as an empty string, so callers test the text rather
            ' than testing for Nothing.
            Return params(5).Value.ToString()

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "during generation of accessories & spares receipt number from clsStoreAcc_Trn")
            Throw ex

        End Try

    End Function

    'to generate accessory receipt no.
    Public Function GenerateAccReceiptNoWithSerials(ByVal userCode As String, ByVal rolename As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal strSerials As String) As String

        ' Same as GenerateAccReceiptNo with an extra serial list. It calls
        ' spr_Generate_acc_receipt_with_serials, and the output moves to index 6.
        Try
            Dim params(6) As SqlClient.SqlParameter

            params(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            params(1) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(2) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(3) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(4) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            ' The serials are inserted before the output parameter, which is why the receipt
            ' number is read from params(6) and not params(5).
            params(5) = New SqlClient.SqlParameter("@strSerials", strSerials)
            params(6) = New SqlClient.SqlParameter("@strReceiptNo", SqlDbType.VarChar, 10)
            params(6).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_acc_receipt_with_serials", params)

            Return params(6).Value.ToString()

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "during generation of accessories & spares receipt number from clsStoreAcc_Trn")
            Throw ex

        End Try

    End Function

    'to generate unit receipt no.
    Public Function GenerateUnitReceiptNo(ByVal userCode As String, ByVal rolename As String, ByVal strStockCodes As String, ByVal strQtys As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String) As String

        ' Creates a unit receipt through spr_Generate_unit_receipt and returns its number as text,
        ' with the same 10-character cap and NULL-to-empty behaviour as the accessory receipt.
        Try
            Dim params(5) As SqlClient.SqlParameter

            ' The codes are bound as @strModelCodes, matching ValidateUnitReceiptData and
            ' GetUnitValidateData, so all three unit-receipt calls read the list as model codes.
            params(0) = New SqlClient.SqlParameter("@strModelCodes", strStockCodes)
            params(1) = New SqlClient.SqlParameter("@strQtys", strQtys)
            params(2) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            params(3) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            params(4) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            params(5) = New SqlClient.SqlParameter("@strReceiptNo", SqlDbType.VarChar, 10)
            params(5).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_unit_receipt", params)

            ' Index 5 is the only output here. Inputs 0 to 4 are copied from the arguments without
            ' checks.
            Return params(5).Value.ToString()

        Catch ex As Exception
            Dim fccEx As New fccException
            fccEx.GetErrorMessage(ex, "during generation of accessories & spares receipt number from clsStoreAcc_Trn")
            Throw ex

        End Try

    End Function
End Class
