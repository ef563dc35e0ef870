Imports System
''' <summary>
''' Holds one functionality record as plain get/set properties with no validation;
''' clsFunctionalityMasterHandler reads these to build stored procedure parameters and writes them
''' back in LoadData.
''' </summary>
Public Class clsFunctionalityMaster

    ''' <summary>
    ''' Key of the record. InsertData never sends it, while UpdateData, DeleteData and LoadData use
    ''' it to pick the row, so on a new object it stays 0 until set.
    ''' </summary>
    Private m_fn_id As Integer = 0
    Private m_module_id As Integer = 0
    Private m_menu_id As Integer = 0
    Private m_fn_name As String = ""
    Private m_fn_path As String = ""
    Private m_order_id As Integer = 0
    Private m_created_by As String = ""
    ''' <summary>
    ''' Keeps the default Date value (Date.MinValue) unless the caller sets it; no method in
    ''' clsFunctionalityMasterHandler reads or sends it.
    ''' </summary>
    Private m_created_dt As Date
    Private m_upd_by As String = ""
    ''' <summary>
    ''' Only LoadData writes this, from the upd_dt column; inserts and updates send upd_by but never
    ''' a date.
    ''' </summary>
    Private m_upd_dt As Date

    Public Property fn_id() As Integer
        Get
            Return m_fn_id
        End Get
        Set(ByVal value As Integer)
            m_fn_id = value
        End Set
    End Property
    Public Property module_id() As Integer
        Get
            Return m_module_id
        End Get
        Set(ByVal value As Integer)
            m_module_id = value
        End Set
    End Property
    Public Property menu_id() As Integer
        Get
            Return m_menu_id
        End Get
        Set(ByVal value As Integer)
            m_menu_id = value
        End Set
    End Property

    Public Property fn_name() As String
        Get
            Return m_fn_name
        End Get
        Set(ByVal value As String)
            m_fn_name = value
        End Set
    End Property
    Public Property fn_path() As String
        Get
            Return m_fn_path
        End Get
        Set(ByVal value As String)
            m_fn_path = value
        End Set
    End Property
    Public Property order_id() As Integer
        Get
            Return m_order_id
        End Get
        Set(ByVal value As Integer)
            m_order_id = value
        End Set
    End Property

    Public Property created_by() As String
        Get
            Return m_created_by
        End Get
        Set(ByVal value As String)
            m_created_by = value
        End Set
    End Property
    Public Property created_dt() As Date
        Get
            Return m_created_dt
        End Get
        Set(ByVal value As Date)
            m_created_dt = value
        End Set
    End Property
    Public Property upd_by() As String
        Get
            Return m_upd_by
        End Get
        Set(ByVal value As String)
            m_upd_by = value
        End Set
    End Property
    Public Property upd_dt() As Date
        Get
            Return m_upd_dt
        End Get
        Set(ByVal value As Date)
            m_upd_dt = value
        End Set
    End Property
End Class
