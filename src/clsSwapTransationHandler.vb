' Runs swap-related stored procedures and two inline parameterised SQL statements through
' SqlHelper. The connection string comes from the same session-to-app-setting lookup. The list
' methods return DataSets. The update and swap methods return True only when the procedure's
' RETURN code is 0. GetServiceOrderDataForSwap and GetSwapRecPhoneDetail copy output parameters
' into the two structures declared at the end of the class. Some methods log through fccException
' before rethrowing, some rethrow directly, and the list_swap_wks methods have no handler.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Public Class clsSwapTransationHandler
    ''' <summary>
    ''' Declares no return type, so it returns Object, and callers need a cast or late binding to
    ''' use the DataSet. With no Try block, database errors reach the caller without fccException
    ''' logging.
    ''' </summary>
    Public Function list_swap_wks(ByVal sts As String, ByVal model_code As String, ByVal loc_code As String, ByVal locType As String)
        Dim params(3) As SqlParameter
        params(0) = New SqlParameter("@sts", sts)
        params(1) = New SqlParameter("@model_code", model_code)
        params(2) = New SqlParameter("@loc_code", loc_code)
        params(3) = New SqlParameter("@locType", locType)


        Dim ds_Service_Data As DataSet = New DataSet


        ' Each result set of the procedure becomes a table of the returned DataSet. The four
        ' inputs bind to the procedure by parameter name.
        ds_Service_Data = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "list_swap_wks", params)


        Return (ds_Service_Data)
    End Function


    Public Function list_swap_wks_order(ByVal sts As String, ByVal model_code As String, ByVal loc_code As String, ByVal withS As String)
        Dim params(3) As SqlParameter
        params(0) = New SqlParameter("@sts", sts)
        params(1) = New SqlParameter("@model_code", model_code)
        params(2) = New SqlParameter("@loc_code", loc_code)
        params(3) = New SqlParameter("@withs", withS)

        Dim ds_Service_Data As DataSet = New DataSet


        ds_Service_Data = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "list_swap_wks_order", params)


        Return (ds_Service_Data)
    End Function

    Public Function list_swap_wks_order2008(ByVal sts As String, ByVal model_code As String, ByVal loc_code As String, ByVal withS As String)
        Dim params(3) As SqlParameter
        params(0) = New SqlParameter("@sts", sts)
        params(1) = New SqlParameter("@model_code", model_code)
        params(2) = New SqlParameter("@loc_code", loc_code)
        params(3) = New SqlParameter("@withs", withS)

        Dim ds_Service_Data As DataSet = New DataSet


        ' Calls list_swap_wks_order with the same four parameters as list_swap_wks_order, so for
        ' equal arguments both methods return the same data.
        ds_Service_Data = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "list_swap_wks_order", params)


        Return (ds_Service_Data)
    End Function

    'Getting list of swap phones
    Public Function GetSwapPhoneList(ByVal strWorkshop As String, ByVal strModelCode As String, _
                                     ByVal strStatus As String, ByVal strBoxStatus As String, _
                                     ByVal strMobileSlno As String) As DataSet
        ' Five filter values go to spr_Get_swap_phone_list unchanged. A Nothing argument leaves
        ' its parameter unsent, so the procedure's default for it applies, or the call fails if it
        ' has none.
        Try
            Dim params(4) As SqlParameter
            params(0) = New SqlParameter("@strWorkshop", strWorkshop)
            params(1) = New SqlParameter("@strModelCode", strModelCode)
            params(2) = New SqlParameter("@strStatus", strStatus)
            params(3) = New SqlParameter("@strBoxStatus", strBoxStatus)
            params(4) = New SqlParameter("@strMobileSlno", strMobileSlno)
            Dim dsSwapPhoneList As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_swap_phone_list", params)
            Return dsSwapPhoneList
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "during getting list of swap phone from clsSwapTransationHandler")
            Throw ex
        End Try
    End Function

    'Getting list of swap phones
    Public Function GetSwapPhoneListGenWty(ByVal strWorkshop As String, ByVal strModelCode As String, _
                                     ByVal strStatus As String, ByVal strBoxStatus As String, _
                                     ByVal strMobileSlno As String) As DataSet
        Try
            Dim params(4) As SqlParameter
            params(0) = New SqlParameter("@strWorkshop", strWorkshop)
            params(1) = New SqlParameter("@strModelCode", strModelCode)
            params(2) = New SqlParameter("@strStatus", strStatus)
            params(3) = New SqlParameter("@strBoxStatus", strBoxStatus)
            params(4) = New SqlParameter("@strMobileSlno", strMobileSlno)
            ' Takes exactly the inputs of GetSwapPhoneList and differs only in calling
            ' spr_Get_swap_phone_list_gen_wty.
            Dim dsSwapPhoneList As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_swap_phone_list_gen_wty", params)
            Return dsSwapPhoneList
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "during getting list of swap phone from clsSwapTransationHandler")
            Throw ex
        End Try
    End Function

    'Updating swap phone record if the process is Canceled
    Public Function UpdateSwapRecord(ByVal strMobileSlno As String, ByVal strBoxNo As String, _
                                     ByVal strRepairStatus As String, ByVal strUserCode As String) As Boolean
        Try
            ' Five slots: four inputs, then the return code at index 4, which is read back after
            ' the call.
            Dim params(4) As SqlParameter
            params(0) = New SqlParameter("@strMobileSlno", strMobileSlno)
            params(1) = New SqlParameter("@strBoxNo", strBoxNo)
            params(2) = New SqlParameter("@strRepairStatus", strRepairStatus)
            params(3) = New SqlParameter("@strUserCode", strUserCode)
            params(4) = New SqlParameter("ReturnValue", SqlDbType.BigInt)
            params(4).Direction = ParameterDirection.ReturnValue
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_swap_record", params)
            ' Return code 0 maps to True, and any other code, such as 1 or -1, maps to False. A
            ' code beyond Int32 range makes CInt throw, and the Catch logs and rethrows it.
            Dim iReturnVal As Integer = CInt(params(4).Value)
            If iReturnVal = 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "during updating swap phone record from clsSwapTransationHandler")
            Throw ex
        End Try
    End Function

    Public Function __UpdateSwapRecord(ByVal strWorkshop As String, ByVal strMobileSlno As String, ByVal strBoxNo As String, _
                                     ByVal strRepairStatus As String, ByVal strUserCode As String) As Boolean
        Try
            Dim params(5) As SqlParameter
            params(0) = New SqlParameter("@strWorkshop", strWorkshop)
            params(1) = New SqlParameter("@strMobileSlno", strMobileSlno)
            params(2) = New SqlParameter("@strBoxNo", strBoxNo)
            params(3) = New SqlParameter("@strRepairStatus", strRepairStatus)
            params(4) = New SqlParameter("@strUserCode", strUserCode)
            params(5) = New SqlParameter("ReturnValue", SqlDbType.BigInt)
            params(5).Direction = ParameterDirection.ReturnValue
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_swap_record", params)
            Dim iReturnVal As Integer = CInt(params(5).Value)
            If iReturnVal = 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "during updating swap phone record from clsSwapTransationHandler")
            Throw ex
        End Try
    End Function

    'to get data related to service order
    Public Function GetServiceOrderDataForSwap(ByVal strSerOrderNo As String) As structServiceOrderData
        Try
            Dim ObjSerOrdData As structServiceOrderData
            ' Ten slots: the order number goes in, and nine outputs come back. Their sizes bound
            ' the returned text, for example 20 characters for each serial number and 250 for
            ' remarks.
            Dim params(9) As SqlParameter
            params(0) = New SqlParameter("@strSerOrderNo", strSerOrderNo)
            params(1) = New SqlParameter("@strSerMobileSlno", SqlDbType.VarChar, 20)
            params(1).Direction = ParameterDirection.Output
            params(2) = New SqlParameter("@strSerModelCode", SqlDbType.VarChar, 10)
            params(2).Direction = ParameterDirection.Output
            params(3) = New SqlParameter("@strSerStockCode", SqlDbType.VarChar, 35)
            params(3).Direction = ParameterDirection.Output
            params(4) = New SqlParameter("@strSerOrdStatus", SqlDbType.VarChar, 10)
            params(4).Direction = ParameterDirection.Output
            ' Declared as Char of length 1, so the swap status comes back as a single character
            ' that fits the Char field.
            params(5) = New SqlParameter("@strSwapStatus", SqlDbType.Char, 1)
            params(5).Direction = ParameterDirection.Output
            params(6) = New SqlParameter("@strSwappedMobileSlno", SqlDbType.VarChar, 20)
            params(6).Direction = ParameterDirection.Output
            params(7) = New SqlParameter("@strSwappedModelCode", SqlDbType.VarChar, 10)
            params(7).Direction = ParameterDirection.Output
            params(8) = New SqlParameter("@strSwappedDt", SqlDbType.VarChar, 10)
            params(8).Direction = ParameterDirection.Output
            params(9) = New SqlParameter("@strSwappedRemarks", SqlDbType.VarChar, 250)
            params(9).Direction = ParameterDirection.Output
            ' The order number is the only input, and every other field of the structure comes
            ' back through an output parameter.
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_ser_ord_dataforswap", params)
            ' ToString turns each NULL string output into an empty string, so these String fields
            ' are never Nothing after a successful call.
            With ObjSerOrdData
                .strSerMobileSlno = params(1).Value.ToString
                .strSerModelCode = params(2).Value.ToString
                .strSerStockCode = params(3).Value.ToString
                .strSerOrdStatus = params(4).Value.ToString
                ' CChar has no DBNull fallback. If the procedure leaves the swap status NULL, the
                ' field keeps its default Char value.
                If Not IsDBNull(params(5).Value) Then .strSwapStatus = CChar(params(5).Value)
                .strSwappedMobileSlno = params(6).Value.ToString
                .strSwappedModelCode = params(7).Value.ToString
                .strSwappedDt = params(8).Value.ToString
                .strSwappedRemarks = params(9).Value.ToString
            End With
            Return ObjSerOrdData
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "during getting data related to service order for swapping process from clsSwapTransationHandler")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks up a phone by serial number and returns four output values: model code, box number,
    ''' repaired status and location code.
    ''' </summary>
    Public Function GetSwapRecPhoneDetail(ByVal strMobileSlno As String) As structSwapPhoneDetail
        Try
            Dim params(4) As SqlParameter
            Dim ObjSwapPhoneDetail As structSwapPhoneDetail
            params(0) = New SqlParameter("@strMobileSlno", strMobileSlno)
            params(1) = New SqlParameter("@strModelCode", SqlDbType.VarChar, 10)
            params(1).Direction = ParameterDirection.Output
            params(2) = New SqlParameter("@strBoxNo", SqlDbType.VarChar, 20)
            params(2).Direction = ParameterDirection.Output
            ' @strReairedStatus must keep this exact spelling because parameters bind by name, and
            ' its value lands in strRepairedStatus.
            params(3) = New SqlParameter("@strReairedStatus", SqlDbType.VarChar, 20)
            params(3).Direction = ParameterDirection.Output
            params(4) = New SqlParameter("@strLocCode", SqlDbType.VarChar, 20)
            params(4).Direction = ParameterDirection.Output
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_ser_swaprec_phonedetail", params)
            With ObjSwapPhoneDetail
                .strModelCode = params(1).Value.ToString
                .strBoxNo = params(2).Value.ToString
                .strRepairedStatus = params(3).Value.ToString
                .strLocCode = params(4).Value.ToString
            End With
            Return ObjSwapPhoneDetail
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "during getting data of swaping mobile from clsSwapTransationHandler")
            Throw ex
        End Try
    End Function
    'for swapping mobiles
    Public Function SwappingMobiles(ByVal strSerOrderNo As String, ByVal serRepaireStatus As String, _
                                    ByVal swapMobileNo As String, ByVal strRemarks As String, _
                                    ByVal strLocation As String, ByVal strUserCode As String) As Boolean
        Try
            Dim params(6) As SqlParameter
            params(0) = New SqlParameter("@strSerOrderNo", strSerOrderNo)
            params(1) = New SqlParameter("@serRepaireStatus", serRepaireStatus)
            params(2) = New SqlParameter("@swapMobileNo", swapMobileNo)
            params(3) = New SqlParameter("@strRemarks", strRemarks)
            params(4) = New SqlParameter("@strLocation", strLocation)
            params(5) = New SqlParameter("@strUserCode", strUserCode)
            ' The return code at index 6 decides the result: 0 gives True, and anything else gives
            ' False.
            params(6) = New SqlParameter("ReturnValue", SqlDbType.BigInt)
            params(6).Direction = ParameterDirection.ReturnValue
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_swapping_mobile", params)
            Dim iReturnVal As Integer = CInt(params(6).Value)
            If iReturnVal = 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Rethrows directly, without the fccException logging that the handlers above perform.
            Throw ex
        End Try
    End Function
    'for swapping mobiles
    Public Function SwappingMobilesReason(ByVal strSerOrderNo As String, ByVal serRepaireStatus As String, _
                                    ByVal swapMobileNo As String, ByVal strRemarks As String, _
                                    ByVal strLocation As String, ByVal strUserCode As String, ByVal swapReason As String, ByVal PartAllowChange As String) As Boolean
        Try
            ' Same as SwappingMobiles plus @swapReason and @PartAllowChange. These shift the
            ' return code to index 8, and the call targets spr_ser_swapping_mobile_reason.
            Dim params(8) As SqlParameter
            params(0) = New SqlParameter("@strSerOrderNo", strSerOrderNo)
            params(1) = New SqlParameter("@serRepaireStatus", serRepaireStatus)
            params(2) = New SqlParameter("@swapMobileNo", swapMobileNo)
            params(3) = New SqlParameter("@strRemarks", strRemarks)
            params(4) = New SqlParameter("@strLocation", strLocation)
            params(5) = New SqlParameter("@strUserCode", strUserCode)
            params(6) = New SqlParameter("@swapReason", swapReason)
            params(7) = New SqlParameter("@PartAllowChange", PartAllowChange)
            params(8) = New SqlParameter("ReturnValue", SqlDbType.BigInt)
            params(8).Direction = ParameterDirection.ReturnValue
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_swapping_mobile_reason", params)
            Dim iReturnVal As Integer = CInt(params(8).Value)
            If iReturnVal = 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function IsSparePart(ByVal stk_Code As String) As Boolean
        Try

            ' Matches only rows whose cat_code is '02', so the result is True just when the stock
            ' code exists with that category.
            Dim strSql As String = "select stk_code from tbl_mst_stock where cat_code='02' and stk_code=@stk_code"
            Dim params(0) As SqlParameter
            ' If replaces Nothing with an empty string because a SqlParameter whose Value is
            ' Nothing is not sent at all, and the query would then fail for a missing @stk_code.
            params(0) = New SqlParameter("@stk_code", If(stk_Code, ""))
            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, params)
            ' Any row count above zero returns True, so duplicate matching stock rows still give
            ' True.
            If ds.Tables(0).Rows.Count > 0 Then
                Return (True)
            End If
            Return (False)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    'for change the service level and service code
    Public Sub ChangeSerLevelSerCode(ByVal ord_no As String, ByVal ser_level As String, ByVal ser_code As String)
        Try
            Dim strSql As String
            ' The WHERE clause limits the update to rows with this order number. If none match,
            ' nothing changes and no error is raised, since the affected-row count is not checked.
            strSql = "update tbl_ser_ord_estimate_hdr set ser_code=@ser_code , " & "ser_level=@ser_level where ord_no =@ord_no"
            Dim params(2) As SqlParameter
            ' Each Nothing argument becomes an empty string for the same reason as in IsSparePart,
            ' so that value is written into the column.
            params(0) = New SqlParameter("@ser_code", If(ser_code, ""))
            params(1) = New SqlParameter("@ser_level", If(ser_level, ""))
            params(2) = New SqlParameter("@ord_no", If(ord_no, ""))
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, params)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Filled by GetServiceOrderDataForSwap from its output parameters. strSwapStatus is a Char
    ''' rather than a String, unlike every other field.
    ''' </summary>
    Public Structure structServiceOrderData
        Dim strSerMobileSlno As String
        Dim strSerModelCode As String
        Dim strSerStockCode As String
        Dim strSerOrdStatus As String
        Dim strSwapStatus As Char
        Dim strSwappedMobileSlno As String
        Dim strSwappedModelCode As String
        Dim strSwappedDt As String
        Dim strSwappedRemarks As String
    End Structure

    ''' <summary>
    ''' Filled by GetSwapRecPhoneDetail. All four fields are strings and are empty when the matching
    ''' output is NULL.
    ''' </summary>
    Public Structure structSwapPhoneDetail
        Dim strModelCode As String
        Dim strBoxNo As String
        Dim strRepairedStatus As String
        Dim strLocCode As String
    End Structure
End Class
