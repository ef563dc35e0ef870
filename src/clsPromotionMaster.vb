''' <summary>
''' Holds one promotion record: an Integer code, a description, a validity window, and audit and
''' active fields, each behind a pass-through property. The class decides nothing about whether a
''' promotion is in force. Checking a date against valid_from_dt and valid_to_dt is left to callers.
''' clsModelMaster refers to promotions by a text prmt_code, so callers convert between that text
''' and the Integer held here.
''' </summary>
Public Class clsPromotionMaster

    ''' <summary>
    ''' Integer code starting at 0, so a new instance reports 0 until assigned.
    ''' </summary>
    Private m_prmt_code As Integer = 0
    Private m_prmt_desc As String = ""
    ''' <summary>
    ''' Neither bound has an initializer or an ordering check, so valid_to_dt before valid_from_dt
    ''' is stored as given.
    ''' </summary>
    Private m_valid_from_dt As Date
    Private m_valid_to_dt As Date
    Private m_upd_by As String = ""
    ''' <summary>
    ''' System.DateTime is the same type as VB's Date, so upd_dt behaves exactly like the Date
    ''' fields around it.
    ''' </summary>
    Private m_upd_dt As System.DateTime
    Private m_active As String = ""
    Private m_created_by As String = ""
    ''' <summary>
    ''' The string is converted to a Date at construction, which compiles only with Option Strict
    ''' Off.
    ''' </summary>
    Private m_created_dt As Date = "12:00:00 AM"
    Public Property prmt_code() As Integer
        Get
            Return m_prmt_code
        End Get
        Set(ByVal Value As Integer)
            m_prmt_code = Value
        End Set
    End Property
    Public Property prmt_desc() As String
        Get
            Return m_prmt_desc
        End Get
        Set(ByVal Value As String)
            m_prmt_desc = Value
        End Set
    End Property

    Public Property valid_from_dt() As Date
        Get
            Return m_valid_from_dt
        End Get
        Set(ByVal Value As Date)
            m_valid_from_dt = Value
        End Set
    End Property

    Public Property valid_to_dt() As Date
        Get
            Return m_valid_to_dt
        End Get
        Set(ByVal Value As Date)
            m_valid_to_dt = Value
        End Set
    End Property




    ''' <summary>
    ''' Not set automatically on construction; it keeps its initial value until a caller assigns
    ''' one.
    ''' </summary>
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

    Public Property upd_dt() As System.DateTime
        Get
            Return m_upd_dt
        End Get
        Set(ByVal Value As System.DateTime)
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
End Class
