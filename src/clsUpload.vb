' Carries the settings and counters of one upload run: a transaction type, user and last update
' time, plus four read counts for header, detail, transaction and stock records, each a plain
' property over a private field.
Imports Microsoft.VisualBasic

Public Class clsUpload
#Region "Member Variables"
    Private m_trn_type As String = ""
    ''' <summary>
    ''' No initializer, so last_upd_dt reads as Date.MinValue until set; the four counts start at
    ''' zero and change only through their setters, since nothing here increments them.
    ''' </summary>
    Private m_last_upd_dt As Date
    Private m_user_code As String = ""
    Private m_read_count_hdr As Integer = 0
    Private m_read_count_det As Integer = 0
    Private m_read_count_trans As Integer = 0
    Private m_read_count_stk As Integer = 0

#End Region

#Region "Public Properties"
    Public Property trn_type() As String
        Get
            Return m_trn_type
        End Get
        Set(ByVal value As String)
            m_trn_type = value
        End Set
    End Property
    Public Property last_upd_dt() As Date
        Get
            Return m_last_upd_dt
        End Get
        Set(ByVal value As Date)
            m_last_upd_dt = value
        End Set
    End Property
    Public Property user_code() As String
        Get
            Return m_user_code
        End Get
        Set(ByVal value As String)
            m_user_code = value
        End Set
    End Property
    ''' <summary>
    ''' Setters accept any integer, negative values included.
    ''' </summary>
    Public Property read_count_hdr() As Integer
        Get
            Return m_read_count_hdr
        End Get
        Set(ByVal value As Integer)
            m_read_count_hdr = value
        End Set
    End Property
    Public Property read_count_det() As Integer
        Get
            Return m_read_count_det
        End Get
        Set(ByVal value As Integer)
            m_read_count_det = value
        End Set
    End Property
    Public Property read_count_trans() As Integer
        Get
            Return m_read_count_trans
        End Get
        Set(ByVal value As Integer)
            m_read_count_trans = value
        End Set
    End Property
    Public Property read_count_stk() As Integer
        Get
            Return m_read_count_stk
        End Get
        Set(ByVal value As Integer)
            m_read_count_stk = value
        End Set
    End Property

#End Region

End Class
