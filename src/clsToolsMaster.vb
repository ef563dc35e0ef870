' Holds one tool or equipment record: number, description, an availability flag held as text, a
' stock total, and who last updated it and when. Every property stores and returns its field
' unchanged. Unlike the other record classes, it keeps no created_by or created_dt fields.
Imports Microsoft.VisualBasic
Public Class clsToolsMaster

    Private m_equip_no As String = ""
    Private m_equip_desc As String = ""
    ''' <summary>
    ''' Held as text rather than Boolean, so any string is accepted and its meaning is decided by
    ''' callers.
    ''' </summary>
    Private m_slno_avail As String = ""
    ''' <summary>
    ''' Whole-number total starting at 0. No check stops it going negative.
    ''' </summary>
    Private m_stk_total As Integer = 0
    

    Private m_upd_by As String = ""
    ''' <summary>
    ''' No initializer, so it reads as the DateTime minimum until assigned.
    ''' </summary>
    Private m_upd_dt As Date
   

    Public Property equip_no() As String
        Get
            Return m_equip_no
        End Get
        Set(ByVal Value As String)
            m_equip_no = Value
        End Set
    End Property

    Public Property equip_desc() As String
        Get
            Return m_equip_desc
        End Get
        Set(ByVal Value As String)
            m_equip_desc = Value
        End Set
    End Property

    Public Property slno_avail() As String
        Get
            Return m_slno_avail
        End Get
        Set(ByVal Value As String)
            m_slno_avail = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting the total does not adjust any other field or record.
    ''' </summary>
    Public Property stk_total() As Integer
        Get
            Return m_stk_total
        End Get
        Set(ByVal Value As Integer)
            m_stk_total = Value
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


End Class
