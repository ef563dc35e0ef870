' Holds one detail line of a service invoice as get/set properties over private fields, with no
' logic, validation or database access of its own; each property returns exactly what was last
' assigned to it.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Imports System.Web
Imports Security.com.Security.Arch

#Region " clsServiceInvoiceDet Class "

Public Class clsServiceInvoiceDet

#Region " Mamber Variables "

    Private m_line_no As Integer = 0
    Private m_inv_no As String = ""
    Private m_stk_code As String = ""
    Private m_stk_desc As String = ""
    ''' <summary>
    ''' chargeable and show_in_bill are kept as text flags whose allowed values are not checked
    ''' here, so any string a caller compares them with must match what was stored exactly,
    ''' including case.
    ''' </summary>
    Private m_chargeable As String = ""
    Private m_show_in_bill As String = ""
    Private m_qty As Integer = 0
    ''' <summary>
    ''' price is Double while qty is Integer, so a line total such as 3 × 2.5 = 7.5 keeps its
    ''' fraction; no total is stored on the line itself.
    ''' </summary>
    Private m_price As Double = 0.0

#End Region

#Region " Public Properties "

    Public Property line_no() As Integer
        Get
            Return m_line_no
        End Get
        Set(ByVal value As Integer)
            m_line_no = value
        End Set
    End Property

    Public Property inv_no() As String
        Get
            Return m_inv_no
        End Get
        Set(ByVal value As String)
            m_inv_no = value
        End Set
    End Property

    Public Property stk_code() As String
        Get
            Return m_stk_code
        End Get
        Set(ByVal value As String)
            m_stk_code = value
        End Set
    End Property


    Public Property stk_desc() As String
        Get
            Return m_stk_desc
        End Get
        Set(ByVal value As String)
            m_stk_desc = value
        End Set
    End Property

    Public Property chargeable() As String
        Get
            Return m_chargeable
        End Get
        Set(ByVal value As String)
            m_chargeable = value
        End Set
    End Property

    Public Property show_in_bill() As String
        Get
            Return m_show_in_bill
        End Get
        Set(ByVal value As String)
            m_show_in_bill = value
        End Set
    End Property

    Public Property qty() As Integer
        Get
            Return m_qty
        End Get
        Set(ByVal value As Integer)
            m_qty = value
        End Set
    End Property

    Public Property price() As Double
        Get
            Return m_price
        End Get
        Set(ByVal value As Double)
            m_price = value
        End Set
    End Property

#End Region

End Class

#End Region
