' Holds a header record keyed by ord_no. It carries a transaction date, an Integer custm_code,
' four cross_sel_* text values, location and user codes, and paired creation and update audit
' fields. It is a plain property bag: each property stores and returns its backing field
' unchanged, and nothing is validated, derived or persisted here.
Imports Microsoft.VisualBasic
Public Class clsSerCCHdr
    Private m_ord_no As String
    Private m_trn_dt As Date
    ''' <summary>
    ''' custm_code is an Integer while every other code here is a String, so a new instance holds 0
    ''' rather than "".
    ''' </summary>
    Private m_custm_code As Integer
    ''' <summary>
    ''' The four cross_sel_* fields are independent free-text values; none is checked against
    ''' another or derived from another.
    ''' </summary>
    Private m_cross_sel_access As String
    Private m_cross_sel_model As String
    Private m_cross_sel_atchmt As String
    Private m_cross_sel_remarks As String
    Private m_loc_code As String
    Private m_user_code As String
    ''' <summary>
    ''' created_by with created_dt, and upd_by with upd_dt, are paired audit values; nothing in this
    ''' class fills either pair, so the caller must set both halves together.
    ''' </summary>
    Private m_created_by As String
    Private m_created_dt As Date
    Private m_upd_by As String
    Private m_upd_dt As Date

    ''' <summary>
    ''' Every String field starts as "", so no text property of a fresh instance returns Nothing.
    ''' trn_dt, created_dt and upd_dt are not set here and stay at Date.MinValue, so that value
    ''' marks a date that was never assigned.
    ''' </summary>
    Sub New()
        m_ord_no = ""
        m_custm_code = 0
        m_cross_sel_access = ""
        m_cross_sel_model = ""
        m_cross_sel_atchmt = ""
        m_cross_sel_remarks = ""
        m_loc_code = ""
        m_user_code = ""
        m_created_by = ""
        m_upd_by = ""

    End Sub

    Public Property ord_no() As String
        Get
            Return m_ord_no
        End Get
        Set(ByVal Value As String)
            m_ord_no = Value
        End Set
    End Property
    Public Property trn_dt() As Date
        Get
            Return m_trn_dt
        End Get
        Set(ByVal Value As Date)
            m_trn_dt = Value
        End Set
    End Property
    Public Property custm_code() As Integer
        Get
            Return m_custm_code
        End Get
        Set(ByVal Value As Integer)
            m_custm_code = Value
        End Set
    End Property
    Public Property cross_sel_access() As String
        Get
            Return m_cross_sel_access
        End Get
        Set(ByVal Value As String)
            m_cross_sel_access = Value
        End Set
    End Property
    Public Property cross_sel_model() As String
        Get
            Return m_cross_sel_model
        End Get
        Set(ByVal Value As String)
            m_cross_sel_model = Value
        End Set
    End Property
    Public Property cross_sel_atchmt() As String
        Get
            Return m_cross_sel_atchmt
        End Get
        Set(ByVal Value As String)
            m_cross_sel_atchmt = Value
        End Set
    End Property
    Public Property cross_sel_remarks() As String
        Get
            Return m_cross_sel_remarks
        End Get
        Set(ByVal Value As String)
            m_cross_sel_remarks = Value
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
    Public Property user_code() As String
        Get
            Return m_user_code
        End Get
        Set(ByVal Value As String)
            m_user_code = Value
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
