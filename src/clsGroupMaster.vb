' Holds one group record as private fields behind read/write properties that store and return
' values unchanged, with no checks or persistence. It carries two code/description pairs, gp_code
' with gp_desc and gp_code_def with gp_desc_def. Setting one pair never alters the other. The
' audit fields are filled only by callers.
Imports System
Public Class clsGroupMaster


    Private m_gp_code_def As String = ""
    Private m_gp_code As String = ""
    Private m_gp_desc As String = ""
    Private m_remarks As String = ""
    Private m_created_by As String = ""
    ''' <summary>
    ''' The two Date fields have no initializer, so they hold the DateTime default, its minimum
    ''' value, until assigned.
    ''' </summary>
    Private m_created_dt As Date
    Private m_upd_by As String = ""
    Private m_upd_dt As Date
    ''' <summary>
    ''' Free text: no allowed values are defined or checked here, so any flag convention lives with
    ''' the callers.
    ''' </summary>
    Private m_active As String = ""
    Private m_gp_desc_def As String = ""
  
    Public Property created_dt() As Date
        Get
            Return m_created_dt
        End Get
        Set(ByVal Value As Date)
            m_created_dt = Value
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
    Public Property gp_code_def() As String
        Get
            Return m_gp_code_def
        End Get
        Set(ByVal Value As String)
            m_gp_code_def = Value
        End Set
    End Property
    Public Property gp_desc_def() As String
        Get
            Return m_gp_desc_def
        End Get
        Set(ByVal Value As String)
            m_gp_desc_def = Value
        End Set
    End Property
    Public Property gp_code() As String
        Get
            Return m_gp_code
        End Get
        Set(ByVal Value As String)
            m_gp_code = Value
        End Set
    End Property

    Public Property gp_desc() As String
        Get
            Return m_gp_desc
        End Get
        Set(ByVal Value As String)
            m_gp_desc = Value
        End Set
    End Property

    Public Property remarks() As String
        Get
            Return m_remarks
        End Get
        Set(ByVal Value As String)
            m_remarks = Value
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


    Public Property upd_dt() As Date
        Get
            Return m_upd_dt
        End Get
        Set(ByVal Value As Date)
            m_upd_dt = Value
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

End Class
