Imports System
''' <summary>
''' Plain holder for one role: an integer id, a name and audit fields, each exposed as a get/set
''' property with no checks.
''' </summary>
Public Class clsRoleMaster

    ''' <summary>
    ''' Defaults to 0; role ids are handled as Integer by clsRoleFunctionalityMappingHandler but as
    ''' String by clsUserRoleMappingHandler.Insert.
    ''' </summary>
    Private m_role_id As Integer = 0
    Private m_role_name As String = ""
    Private m_created_by As String = ""
    ''' <summary>
    ''' No constructor sets the Date fields, so they hold Date.MinValue until assigned; the string
    ''' fields start as empty strings, not Nothing.
    ''' </summary>
    Private m_created_dt As Date
    Private m_upd_by As String = ""
    Private m_upd_dt As Date

    Public Property role_id() As Integer
        Get
            Return m_role_id
        End Get
        Set(ByVal value As Integer)
            m_role_id = value
        End Set
    End Property
    Public Property role_name() As String
        Get
            Return m_role_name
        End Get
        Set(ByVal value As String)
            m_role_name = value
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
