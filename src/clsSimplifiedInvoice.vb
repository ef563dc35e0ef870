' Carries the inputs and result of one simplified sale (customer, serial number, stock code,
' prices, invoice number, error text) as public fields with no behaviour; the three prices are
' Integer and hold whole numbers only.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Imports System.Web
Imports Security.com.Security.Arch

#Region " simplified invoice "

Public Class clsSimplifiedInvoice

    Public custm_name As String = ""
    Public custm_phone As String = ""
    Public cash_custm_code As Integer = 0
    Public mobile_slno As String = ""
    Public stock_code As String = ""
    Public sel_price As Integer = 0
    Public discount As Integer = 0
    Public final_price As Integer = 0
    Public user_code As String = ""
    Public shw_code As String = ""
    Public inv_no As String = ""
    Public error_msg As String = ""

End Class

#End Region
