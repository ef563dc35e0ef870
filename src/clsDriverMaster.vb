Imports System.Data.SqlClient
Imports Security.com.security.data
Imports Security.com.security.util
Imports System.Web


''' <summary>
''' Holds one driver's fields; every property reads and writes its backing field directly, with no
''' checks.
''' </summary>
Public Class clsDriverMaster


    ''' <summary>
    ''' Backing fields for the properties below; only the constructor gives them starting values.
    ''' </summary>
    Private m_drv_code As String
    Private m_drv_name As String
    Private m_civil_id As String
    Private m_Phone As String
    Private m_upd_by As String
    Private m_upd_dt As Date
    Private m_active As String
    Private m_created_by As String
    Private m_created_dt As Date


    Public Property drv_code() As String
        Get
            Return m_drv_code
        End Get
        Set(ByVal Value As String)
            m_drv_code = Value
        End Set
    End Property


    Public Property drv_name() As String
        Get
            Return m_drv_name
        End Get
        Set(ByVal Value As String)
            m_drv_name = Value
        End Set
    End Property

    Public Property civil_id() As String
        Get
            Return m_civil_id
        End Get
        Set(ByVal Value As String)
            m_civil_id = Value
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return m_Phone
        End Get
        Set(ByVal Value As String)
            m_Phone = Value
        End Set
    End Property

    Public Property upd_by() As String
        Get
            Return m_upd_by
        End Get
        Set(ByVal Value As String)
            m_upd_by = Value
        End Set
    End Property

    Public Property created_by() As String
        Get
            Return m_created_by
        End Get
        Set(ByVal Value As String)
            m_created_by = Value
        End Set
    End Property

    Public Property upd_dt() As Date
        Get
            Return m_upd_dt
        End Get
        Set(ByVal Value As Date)
            m_upd_dt = Value
        End Set
    End Property

    Public Property created_dt() As Date
        Get
            Return m_created_dt
        End Get
        Set(ByVal Value As Date)
            m_created_dt = Value
        End Set
    End Property
    Public Property active() As String
        Get
            Return m_active
        End Get
        Set(ByVal Value As String)
            m_active = Value
        End Set
    End Property


    ''' <summary>
    ''' Sets the text fields to empty strings so that reading a property never returns Nothing;
    ''' m_upd_dt is not assigned and keeps the default Date.
    ''' </summary>
    Public Sub New()
        m_drv_code = ""
        m_drv_name = ""
        m_civil_id = ""
        ' The integer 0 is converted to the string "0", so Phone starts as "0" and not as an empty
        ' string.
        m_Phone = 0
        m_upd_by = ""
        m_created_by = ""
        m_active = ""
        ' The text is converted to a Date with a time of midnight and no date part given.
        m_created_dt = "12:00:00 AM"
    End Sub


End Class
