' Holds one user record as fields behind read/write properties, with no logic of its own. It keeps
' two pairs of similar slots, user_type with user_typ and loc_cd with loc_code. Each slot is
' independent, so setting one never updates its twin. Two values sit in Public fields: m_level has
' no property at all, and m_province is also reached through province_code. Most strings start
' empty, but m_active and m_level start as Nothing.
Imports Microsoft.VisualBasic

Public Class clsUserMaster

    Private m_user_code As String = String.Empty
    Private m_user_name As String = String.Empty
    ''' <summary>
    ''' user_type and user_typ are separate fields. A caller reading one will not see a value
    ''' written to the other.
    ''' </summary>
    Private m_user_type As String = String.Empty
    Private m_user_typ As String = String.Empty
    ''' <summary>
    ''' loc_cd and loc_code are likewise independent, each with its own property.
    ''' </summary>
    Private m_loc_cd As String = String.Empty
    Private m_loc_code As String = String.Empty
    Private m_civil_id As String = String.Empty
    Private m_addr1 As String = String.Empty
    Private m_addr2 As String = String.Empty
    Private m_phone As String = String.Empty
    Private m_email_id As String = String.Empty
    ''' <summary>
    ''' Holds whatever text is assigned. This class neither transforms nor compares it.
    ''' </summary>
    Private m_pwd As String = String.Empty
    Private m_upd_by As String = String.Empty
    ''' <summary>
    ''' No initializer, so both Date fields read as the DateTime minimum until assigned.
    ''' </summary>
    Private m_upd_dt As Date
    Private m_created_by As String = String.Empty
    Private m_created_dt As Date
    ''' <summary>
    ''' Has no initializer, so active returns Nothing until set, unlike the other strings, which
    ''' start empty.
    ''' </summary>
    Private m_active As String
    ''' <summary>
    ''' Public, with no property and no initializer, so it is read and written directly and is
    ''' Nothing on a new instance.
    ''' </summary>
    Public m_level As String
    ''' <summary>
    ''' Public and also exposed as province_code, so direct writes and property writes change the
    ''' same value.
    ''' </summary>
    Public m_province As String = String.Empty


    Public Property user_code() As String
        Get
            Return m_user_code
        End Get
        Set(ByVal Value As String)
            m_user_code = Value
        End Set
    End Property

    Public Property user_name() As String
        Get
            Return m_user_name
        End Get
        Set(ByVal Value As String)
            m_user_name = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of user_typ, so code that needs both must set both.
    ''' </summary>
    Public Property user_type() As String
        Get
            Return m_user_type
        End Get
        Set(ByVal Value As String)
            m_user_type = Value
        End Set
    End Property
    Public Property user_typ() As String
        Get
            Return m_user_typ
        End Get
        Set(ByVal Value As String)
            m_user_typ = Value
        End Set
    End Property
    Public Property loc_cd() As String
        Get
            Return m_loc_cd
        End Get
        Set(ByVal Value As String)
            m_loc_cd = Value
        End Set
    End Property
    Public Property loc_code() As String
        Get
            Return m_loc_code
        End Get
        Set(ByVal Value As String)
            m_loc_code = Value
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

    Public Property addr1() As String
        Get
            Return m_addr1
        End Get
        Set(ByVal Value As String)
            m_addr1 = Value
        End Set
    End Property

    Public Property addr2() As String
        Get
            Return m_addr2
        End Get
        Set(ByVal Value As String)
            m_addr2 = Value
        End Set
    End Property

    Public Property phone() As String
        Get
            Return m_phone
        End Get
        Set(ByVal Value As String)
            m_phone = Value
        End Set
    End Property


    Public Property email_id() As String
        Get
            Return m_email_id
        End Get
        Set(ByVal Value As String)
            m_email_id = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored string as is. Assigning Nothing replaces the String.Empty default.
    ''' </summary>
    Public Property pwd() As String
        Get
            Return m_pwd
        End Get
        Set(ByVal Value As String)
            m_pwd = Value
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


    Public Property created_by() As String
        Get
            Return m_created_by
        End Get
        Set(ByVal Value As String)
            m_created_by = Value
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

    ''' <summary>
    ''' Returns Nothing on a new instance because the backing field has no initializer.
    ''' </summary>
    Public Property active() As String
        Get
            Return m_active
        End Get
        Set(ByVal Value As String)
            m_active = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by m_province despite the different name, so a rename must cover both.
    ''' </summary>
    Public Property province_code() As String
        Get
            Return m_province
        End Get
        Set(ByVal Value As String)
            m_province = Value
        End Set
    End Property

End Class
