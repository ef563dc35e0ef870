' Writes simplified sales invoices through two stored procedures and copies the procedures' output
' values back into the clsSimplifiedInvoice passed in. Each method binds the invoice's customer,
' mobile_slno, showroom, discount and user fields by name and runs the procedure with
' SqlHelper.ExecuteNonQuery. It then reads the output parameters into that same object, whose
' changes the caller sees. InsertData gets the invoice number from the procedure, while
' InsertDataStamped sends an invoice number the caller has already set.
Imports System.Web
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Public Class clsSimplifiedInvHandler
    'To insert into the simplified Invoice
#Region "InsertData"
    Public Function InsertData(ByRef objDClass As clsSimplifiedInvoice) As Boolean
        Try
            ' Nine slots hold seven inputs, then the two outputs at indexes 7 and 8; the lines
            ' after the call read the outputs by index, so this order has to stay.
            Dim sqlInParams(8) As SqlParameter

            sqlInParams(0) = New SqlParameter("@custm_name", objDClass.custm_name)
            sqlInParams(1) = New SqlParameter("@custm_phone", objDClass.custm_phone)
            sqlInParams(2) = New SqlParameter("@cash_custm_code", objDClass.cash_custm_code)
            sqlInParams(3) = New SqlParameter("@mobile_slno", objDClass.mobile_slno)
            sqlInParams(4) = New SqlParameter("@shw_code", objDClass.shw_code)
            sqlInParams(5) = New SqlParameter("@discount", objDClass.discount)
            sqlInParams(6) = New SqlParameter("@user_code", objDClass.user_code)
            ' Output parameters need an explicit type and size; the procedure's invoice number is
            ' limited to 10 characters and the message to 255.
            sqlInParams(7) = New SqlParameter("@inv_no", SqlDbType.VarChar, 10)
            sqlInParams(7).Direction = ParameterDirection.Output
            sqlInParams(8) = New SqlParameter("@error_msg", SqlDbType.VarChar, 255)
            sqlInParams(8).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_sales_invoice_simplified", sqlInParams)
            ' If the procedure leaves an output unset, its Value is DBNull, whose ToString is an
            ' empty string, so inv_no and error_msg come back empty instead of throwing.
            objDClass.inv_no = sqlInParams(7).Value.ToString
            objDClass.error_msg = sqlInParams(8).Value.ToString

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region
    'To insert into the simplified Invoice which is stamped
#Region "InsertDataStamped"
    Public Function InsertDataStamped(ByRef objDClass As clsSimplifiedInvoice) As Boolean
        Try
            Dim sqlInParams(8) As SqlParameter

            sqlInParams(0) = New SqlParameter("@custm_name", objDClass.custm_name)
            sqlInParams(1) = New SqlParameter("@custm_phone", objDClass.custm_phone)
            sqlInParams(2) = New SqlParameter("@cash_custm_code", objDClass.cash_custm_code)
            sqlInParams(3) = New SqlParameter("@mobile_slno", objDClass.mobile_slno)
            sqlInParams(4) = New SqlParameter("@shw_code", objDClass.shw_code)
            sqlInParams(5) = New SqlParameter("@discount", objDClass.discount)
            sqlInParams(6) = New SqlParameter("@user_code", objDClass.user_code)
            ' Here the invoice number is an input taken from objDClass, so the caller must fill
            ' inv_no before calling; error_msg is the only output.
            sqlInParams(7) = New SqlParameter("@inv_no", objDClass.inv_no)
            sqlInParams(8) = New SqlParameter("@error_msg", SqlDbType.VarChar, 255)
            sqlInParams(8).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_sales_invoice_simplified_stamped", sqlInParams)
            objDClass.error_msg = sqlInParams(8).Value.ToString

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region
End Class
