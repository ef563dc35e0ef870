' Holds one location record as fields behind read/write properties, with no logic of its own. Two
' properties use names unlike their fields: iscala_custm_code reads and writes m_icus, and
' warehouse_code reads and writes m_wrcd. province_code is backed by a Public field, so the value
' can be changed through the property or directly, and both paths reach the same storage. Some
' string fields start empty while others start as Nothing, so readers must handle both.
Imports Microsoft.VisualBasic
Public Class clsLocationMaster

    Private m_loc_code As String = ""
    Private m_loc_name As String = ""
    Private m_loc_type As String = ""
    ''' <summary>
    ''' loc_type2, cost_center, wksp_shw, phone, addr2, manager and supervisor have no initializer
    ''' and read as Nothing until assigned. A caller comparing them with "" must also allow for
    ''' Nothing.
    ''' </summary>
    Private m_loc_type2 As String
    Private m_cost_center As String
    ''' <summary>
    ''' Has no initializer, but an Integer defaults to 0, so wksp_level reads 0 on a new instance.
    ''' </summary>
    Private m_wksp_level As Integer
    Private m_wksp_shw As String
    ''' <summary>
    ''' Held as text, not Boolean, so any string is accepted and the meaning of each value is
    ''' decided by callers.
    ''' </summary>
    Private m_allow_update_price As String = ""
    Private m_phone As String
    Private m_addr1 As String = ""
    Private m_addr2 As String
    Private m_wrcd As String = ""
    Private m_icus As String = ""
    Private m_manager As String
    Private m_supervisor As String
    Private m_upd_by As String = ""
    ''' <summary>
    ''' No initializer, so this holds the DateTime minimum until set. created_dt below starts from a
    ''' midnight string literal instead.
    ''' </summary>
    Private m_upd_dt As Date
    Private m_active As String = ""
    Private m_created_by As String = ""
    ''' <summary>
    ''' The string is converted to a Date at construction, which requires Option Strict Off.
    ''' </summary>
    Private m_created_dt As Date = "12:00:00 AM"


    ''' <summary>
    ''' Public, so code outside the class can bypass province_code and write this field directly;
    ''' either route changes the same value.
    ''' </summary>
    Public m_province_code As String = ""

    Public Property province_code() As String
        Get
            Return m_province_code
        End Get
        Set(ByVal Value As String)
            m_province_code = Value
        End Set
    End Property

    Public Property allow_update_price() As String
        Get
            Return m_allow_update_price
        End Get
        Set(ByVal Value As String)
            m_allow_update_price = Value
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


    ''' <summary>
    ''' Backed by m_icus despite the different name, so a rename or search must cover both names.
    ''' </summary>
    Public Property iscala_custm_code() As String
        Get
            Return m_icus
        End Get
        Set(ByVal Value As String)
            m_icus = Value
        End Set
    End Property


    ''' <summary>
    ''' Backed by m_wrcd; the same naming mismatch applies as for iscala_custm_code.
    ''' </summary>
    Public Property warehouse_code() As String
        Get
            Return m_wrcd
        End Get
        Set(ByVal Value As String)
            m_wrcd = Value
        End Set
    End Property


    Public Property loc_name() As String
        Get
            Return m_loc_name
        End Get
        Set(ByVal Value As String)
            m_loc_name = Value
        End Set
    End Property

    Public Property loc_type() As String
        Get
            Return m_loc_type
        End Get
        Set(ByVal Value As String)
            m_loc_type = Value
        End Set
    End Property
    Public Property loc_type2() As String
        Get
            Return m_loc_type2
        End Get
        Set(ByVal Value As String)
            m_loc_type2 = Value
        End Set
    End Property


    Public Property cost_center() As String
        Get
            Return m_cost_center
        End Get
        Set(ByVal Value As String)
            m_cost_center = Value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is accepted, including negatives, because no range is enforced.
    ''' </summary>
    Public Property wksp_level() As Integer
        Get
            Return m_wksp_level
        End Get
        Set(ByVal Value As Integer)
            m_wksp_level = Value
        End Set
    End Property

    Public Property wksp_shw() As String
        Get
            Return m_wksp_shw
        End Get
        Set(ByVal Value As String)
            m_wksp_shw = Value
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

    Public Property manager() As String
        Get
            Return m_manager
        End Get
        Set(ByVal Value As String)
            m_manager = Value
        End Set
    End Property

    Public Property supervisor() As String
        Get
            Return m_supervisor
        End Get
        Set(ByVal Value As String)
            m_supervisor = Value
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

End Class
