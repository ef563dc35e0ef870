' Updates service orders, mostly by passing an order number, its current and next status,
' location, user and a fixed department label such as "Logistics_Out", "Showroom" or "Technician"
' to stored procedures. Each stored procedure call fills a fixed-size SqlParameter array; VB array
' bounds are inclusive, so sqlParam(8) holds nine entries. Every call sends an empty @IMETCode and
' turns the affected row count into a Boolean. Failures are logged through fccException with a
' method label, and the original exception is rethrown. Two plain SQL updates set the box number
' and billing type, and one query reads the latest swapped mobile serial number.
Option Explicit On

Imports RenleTec.fccException
Imports System.Data.SqlClient
Imports RenleTec.ZENVATRA_Constants
Imports System.web
Imports Security.com.security.util
Imports Security.com.security.arch
Imports RenleTec.clsComCst

Partial Public Class clsSerOrderHandler


    ''' <summary>
    ''' Sends the order to spr_Update_Driver_Logistic under department "Logistics_Out" with the
    ''' driver code and an airway bill, which defaults to an empty string when omitted. Only a
    ''' positive row count gives True. A count of 0 gives False, and so does -1, which SQL Server
    ''' reports when row counting is switched off in the procedure.
    ''' </summary>
    Public Function updateAllocateDriverLogistic(ByVal ord_no As String, _
                                  ByVal Status As Integer, ByVal Status_New As Integer, _
                                  ByVal loc_code As String, ByVal user_code As String, ByVal driver As String, Optional ByVal airways_bill As String = "") As Boolean

        Dim sqlParam(8) As SqlParameter

        Try

            sqlParam(0) = New SqlParameter("@ord_no", ord_no)
            sqlParam(1) = New SqlParameter("@Status", Status)
            sqlParam(2) = New SqlParameter("@Status_New", Status_New)
            sqlParam(3) = New SqlParameter("@loc_code", loc_code)
            sqlParam(4) = New SqlParameter("@user_code", user_code)
            sqlParam(5) = New SqlParameter("@Department", "Logistics_Out")
            sqlParam(6) = New SqlParameter("@IMETCode", "")
            sqlParam(7) = New SqlParameter("@drv_code", driver)
            sqlParam(8) = New SqlParameter("@airways_bill", airways_bill)

            ' The connection string is looked up in the application settings under the name stored
            ' in session "DBConnection". Without a current HTTP session this line throws.
            Dim i As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Update_Driver_Logistic", sqlParam)
            If i > 0 Then
                Return True
            Else
                Return False
            End If

        Catch objException As Exception

            Dim objAppExp As New fccException
            objAppExp.ErrorNumber = ""
            Dim log As String = "updateallocateDriverLogistic in clsSerOrderHandler"
            objAppExp.GetErrorMessage(objException, log)
            ' After logging, the same exception object that SqlHelper raised is thrown on to the
            ' caller.
            Throw objException
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as driver allocation, but uses department "Logistics_In" and calls
    ''' spr_Accept_Driver_Logistic. Free-text logistics remarks take the place of the driver and
    ''' airway bill. The result is True only when more than zero rows change.
    ''' </summary>
    Public Function updateAcceptDriverLogistic(ByVal ord_no As String, _
                                  ByVal Status As Integer, ByVal Status_New As Integer, _
                                  ByVal loc_code As String, ByVal user_code As String, ByVal logisticsremarks As String) As Boolean

        Dim sqlParam(7) As SqlParameter

        Try

            sqlParam(0) = New SqlParameter("@ord_no", ord_no)
            sqlParam(1) = New SqlParameter("@Status", Status)
            sqlParam(2) = New SqlParameter("@Status_New", Status_New)
            sqlParam(3) = New SqlParameter("@loc_code", loc_code)
            sqlParam(4) = New SqlParameter("@user_code", user_code)
            sqlParam(5) = New SqlParameter("@Department", "Logistics_In")
            sqlParam(6) = New SqlParameter("@IMETCode", "")
            sqlParam(7) = New SqlParameter("@logisticsremarks", logisticsremarks)

            Dim i As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Accept_Driver_Logistic", sqlParam)
            If i > 0 Then
                Return True
            Else
                Return False
            End If

        Catch objException As Exception

            Dim objAppExp As New fccException
            objAppExp.ErrorNumber = ""
            Dim log As String = "updateacceptDriverLogistic in clsSerOrderHandler"
            objAppExp.GetErrorMessage(objException, log)
            Throw objException
        End Try
    End Function

    ''' <summary>
    ''' Calls spr_Update_SO_Tech under department "Showroom" with seven parameters and no driver or
    ''' remarks.
    ''' </summary>
    Public Function updateAcceptDriverShowroom(ByVal ord_no As String, _
                                  ByVal Status As Integer, ByVal Status_New As Integer, _
                                  ByVal loc_code As String, ByVal user_code As String) As Boolean

        Dim sqlParam(6) As SqlParameter

        Try

            sqlParam(0) = New SqlParameter("@ord_no", ord_no)
            sqlParam(1) = New SqlParameter("@Status", Status)
            sqlParam(2) = New SqlParameter("@Status_New", Status_New)
            ' This procedure takes @LocCode and @UserCode instead of the @loc_code and @user_code
            ' names used by the other calls. SQL Server binds stored procedure parameters by name,
            ' so these names must match the procedure's declaration.
            sqlParam(3) = New SqlParameter("@LocCode", loc_code)
            sqlParam(4) = New SqlParameter("@UserCode", user_code)
            sqlParam(5) = New SqlParameter("@Department", "Showroom")
            sqlParam(6) = New SqlParameter("@IMETCode", "")

            Dim i As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Update_SO_Tech", sqlParam)
            If i > 0 Then
                Return True
            Else
                Return False
            End If

        Catch objException As Exception

            Dim objAppExp As New fccException
            objAppExp.ErrorNumber = ""
            Dim log As String = "updateacceptDriverShowroom in clsSerOrderHandler"
            objAppExp.GetErrorMessage(objException, log)
            Throw objException
        End Try
    End Function

    ''' <summary>
    ''' Writes the box number directly to tbl_ser_order for one order, sending Nothing in either
    ''' argument as an empty string. True means at least one order row had that number.
    ''' </summary>
    Public Function update_boxno(ByVal ord_no As String, ByVal boxno As String) As Boolean
        Dim strSql As String

        Try
            strSql = "update tbl_ser_order set boxno=@boxno where ord_no=@ord_no"

            Dim sqlParam(1) As SqlParameter
            sqlParam(0) = New SqlParameter("@boxno", If(boxno, ""))
            sqlParam(1) = New SqlParameter("@ord_no", If(ord_no, ""))

            Dim iRowsEffected As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(httpcontext.current.Session("DBConnection").ToString()), CommandType.Text, strSql, sqlParam)

            If iRowsEffected <> 0 Then
                Return True
            Else
                Return False
            End If
        Catch objException As Exception
            Dim objAppExp As New fccException
            objAppExp.ErrorNumber = ""
            Dim strLog As String = "updateboxno in clsSerOrderHandler"
            objAppExp.GetErrorMessage(objException, strLog)
            Throw objException
        End Try
    End Function

    Public Function updateAllocateTechnicianLogistic(ByVal ord_no As String, _
                                 ByVal Status As Integer, ByVal Status_New As Integer, _
                                 ByVal loc_code As String, ByVal user_code As String, ByVal technician As String, _
                                 ByVal productcode As String, ByVal deliv_dt As Date) As Boolean

        Dim sqlParam(9) As SqlParameter

        Try

            sqlParam(0) = New SqlParameter("@ord_no", ord_no)
            sqlParam(1) = New SqlParameter("@Status", Status)
            sqlParam(2) = New SqlParameter("@Status_New", Status_New)
            sqlParam(3) = New SqlParameter("@loc_code", loc_code)
            sqlParam(4) = New SqlParameter("@user_code", user_code)

            ' The department label depends on the status pair. Status 1 moving to Status_New 4 is
            ' labelled "Technician". Any other pair, e.g. (1, 3) or (2, 4), gets
            ' "Technican_Allocated".
            If (Status = 1 And Status_New = 4) Then
                sqlParam(5) = New SqlParameter("@Department", "Technician")
            Else
                sqlParam(5) = New SqlParameter("@Department", "Technican_Allocated")
            End If
            sqlParam(6) = New SqlParameter("@IMETCode", "")
            sqlParam(7) = New SqlParameter("@technician", technician)
            sqlParam(8) = New SqlParameter("@prod_code", productcode)
            sqlParam(9) = New SqlParameter("@deliv_dt", deliv_dt)


            If (SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Allocate_Technician_Logistic", sqlParam) <> 0) Then
                Return True
            Else
                Return False
            End If

        Catch objException As Exception

            Dim objAppExp As New fccException
            objAppExp.ErrorNumber = ""
            Dim log As String = "updateallocateTechnicianLogistic in clsSerOrderHandler"
            objAppExp.GetErrorMessage(objException, log)
            Throw objException
        End Try
    End Function


    ''' <summary>
    ''' Uses the same parameters and department rule as the dated updateAllocateTechnicianLogistic,
    ''' but calls spr_Rec_Allocate_Technician_Logistic, so any other difference in behaviour is
    ''' decided by that procedure.
    ''' </summary>
    Public Function RecupdateAllocateTechnicianLogistic(ByVal ord_no As String, _
                                ByVal Status As Integer, ByVal Status_New As Integer, _
                                ByVal loc_code As String, ByVal user_code As String, ByVal technician As String, _
                                ByVal productcode As String, ByVal deliv_dt As Date) As Boolean

        Dim sqlParam(9) As SqlParameter

        Try

            sqlParam(0) = New SqlParameter("@ord_no", ord_no)
            sqlParam(1) = New SqlParameter("@Status", Status)
            sqlParam(2) = New SqlParameter("@Status_New", Status_New)
            sqlParam(3) = New SqlParameter("@loc_code", loc_code)
            sqlParam(4) = New SqlParameter("@user_code", user_code)

            If (Status = 1 And Status_New = 4) Then
                '------------------For thi status the department is 
                'technician to show in the Job status
                sqlParam(5) = New SqlParameter("@Department", "Technician")
            Else
                sqlParam(5) = New SqlParameter("@Department", "Technican_Allocated")
            End If
            sqlParam(6) = New SqlParameter("@IMETCode", "")
            sqlParam(7) = New SqlParameter("@technician", technician)
            sqlParam(8) = New SqlParameter("@prod_code", productcode)
            sqlParam(9) = New SqlParameter("@deliv_dt", deliv_dt)


            If (SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Rec_Allocate_Technician_Logistic", sqlParam) <> 0) Then
                Return True
            Else
                Return False
            End If

        Catch objException As Exception

            Dim objAppExp As New fccException
            objAppExp.ErrorNumber = ""
            Dim log As String = "updateallocateTechnicianLogistic in clsSerOrderHandler"
            objAppExp.GetErrorMessage(objException, log)
            Throw objException
        End Try
    End Function


    ''' <summary>
    ''' This overload is chosen when no delivery date is passed. It builds the same ten parameters
    ''' as the dated version.
    ''' </summary>
    Public Function updateAllocateTechnicianLogistic(ByVal ord_no As String, _
                                   ByVal Status As Integer, ByVal Status_New As Integer, _
                                   ByVal loc_code As String, ByVal user_code As String, ByVal technician As String, _
                                   ByVal productcode As String) As Boolean

        Dim sqlParam(9) As SqlParameter

        Try

            sqlParam(0) = New SqlParameter("@ord_no", ord_no)
            sqlParam(1) = New SqlParameter("@Status", Status)
            sqlParam(2) = New SqlParameter("@Status_New", Status_New)
            sqlParam(3) = New SqlParameter("@loc_code", loc_code)
            sqlParam(4) = New SqlParameter("@user_code", user_code)

            If (Status = 1 And Status_New = 4) Then
                sqlParam(5) = New SqlParameter("@Department", "Technician")
            Else
                sqlParam(5) = New SqlParameter("@Department", "Technican_Allocated")
            End If
            sqlParam(6) = New SqlParameter("@IMETCode", "")
            sqlParam(7) = New SqlParameter("@technician", technician)
            sqlParam(8) = New SqlParameter("@prod_code", productcode)
            ' DBNull.Value makes the procedure receive SQL NULL. Passing Nothing as a Date would
            ' instead send DateTime.MinValue, which is below the smallest datetime SQL Server
            ' accepts.
            sqlParam(9) = New SqlParameter("@deliv_dt", System.DBNull.Value)


            If (SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Allocate_Technician_Logistic", sqlParam) <> 0) Then
                Return True
            Else
                Return False
            End If

        Catch objException As Exception

            Dim objAppExp As New fccException
            objAppExp.ErrorNumber = ""
            Dim log As String = "updateallocateTechnicianLogistic in clsSerOrderHandler"
            objAppExp.GetErrorMessage(objException, log)
            Throw objException
        End Try
    End Function

    ''' <summary>
    ''' Moves the order to another technician through spr_Reallocate_Technician. The department is
    ''' always "Technican_Allocated" and no product code is sent, so the array holds nine
    ''' parameters. Any nonzero row count gives True.
    ''' </summary>
    Public Function updateReallocateTechnicianLogistic(ByVal ord_no As String, _
                                      ByVal Status As Integer, ByVal Status_New As Integer, _
                                      ByVal loc_code As String, ByVal user_code As String, ByVal technician As String, _
                                      ByVal deliv_dt As Date) As Boolean

        Dim sqlParam(8) As SqlParameter

        Try

            sqlParam(0) = New SqlParameter("@ord_no", ord_no)
            sqlParam(1) = New SqlParameter("@Status", Status)
            sqlParam(2) = New SqlParameter("@Status_New", Status_New)
            sqlParam(3) = New SqlParameter("@loc_code", loc_code)
            sqlParam(4) = New SqlParameter("@user_code", user_code)
            sqlParam(5) = New SqlParameter("@Department", "Technican_Allocated")
            sqlParam(6) = New SqlParameter("@IMETCode", "")
            sqlParam(7) = New SqlParameter("@technician", technician)
            sqlParam(8) = New SqlParameter("@deliv_dt", deliv_dt)


            If (SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Reallocate_Technician", sqlParam) <> 0) Then
                Return True
            Else
                Return False
            End If

        Catch objException As Exception

            Dim objAppExp As New fccException
            objAppExp.ErrorNumber = ""
            Dim log As String = "updatereallocateTechnicianLogistic in clsSerOrderHandler"
            objAppExp.GetErrorMessage(objException, log)
            Throw objException
        End Try
    End Function

    Public Function GetMobSlNoAfterSwap(ByVal strSerOrNo As String) As String

        Dim strSQL As String

        Try

            ' The subquery finds the newest swap date for the order, and a single @ord_no
            ' parameter serves both references to it. If two swaps share that date, both rows
            ' match and ExecuteScalar returns whichever comes first. If the order has no swap,
            ' ExecuteScalar yields Nothing and the method returns Nothing.
            strSQL = "SELECT ser_mobile_slno FROM tbl_ser_swap_isu WHERE ord_no=@ord_no"
            strSQL += " AND swap_dt=(SELECT max(swap_dt) from tbl_ser_swap_isu WHERE ord_no=@ord_no)"

            Dim sqlParam As New SqlParameter("@ord_no", If(strSerOrNo, ""))

            Return CType(SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, sqlParam), String)
        Catch ex As Exception
            Dim objAppExp As New fccException
            objAppExp.GetErrorMessage(ex, " :- Listing Callibration Report ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sets the billing type on one order and returns the raw affected row count, which is 0 when
    ''' no order has that number. Unlike the other methods here, failures are rethrown without being
    ''' logged.
    ''' </summary>
    Public Function ChangeBillingType(ByVal ord_no As String, ByVal billingType As String) As Integer

        Try
            Dim strSql As String
            strSql = "Update tbl_ser_order set billing_type =@billing_type where ord_no = @ord_no "
            Dim sqlParam(1) As SqlParameter
            sqlParam(0) = New SqlParameter("@billing_type", If(billingType, ""))
            sqlParam(1) = New SqlParameter("@ord_no", If(ord_no, ""))
            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql, sqlParam)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Holds string results of a validation: a result and a description for each of the symptom,
    ''' fault and part codes, plus a part price, a quantity result and an error text.
    ''' </summary>
    Public Structure strSOTechValidateResult
        Dim sSymptomCodeResult As String
        Dim sSymptomCodeDesc As String
        Dim sFaultCodeResult As String
        Dim sFaultCodeDesc As String
        Dim sPartCodeResult As String
        Dim sPartCodeDesc As String
        Dim sPartCodePrice As String
        Dim sQtyResult As String
        Dim sError As String
    End Structure
End Class
