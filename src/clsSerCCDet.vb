''' <summary>
''' Carries an order number, a transaction date, quest_code, quest_feedback and loc_code, and each
''' property stores or returns its field unchanged. The constructor sets every String field to "",
''' so unset text reads as an empty string rather than Nothing. trn_dt is not set there and keeps
''' Date.MinValue until it is assigned.
''' </summary>
Public Class clsSerCCDet
    Private m_ord_no As String
    Private m_trn_dt As Date
    Private m_quest_code As String
    Private m_quest_feedback As String
    Private m_loc_code As String

    Sub New()
        m_ord_no = ""
        m_quest_code = ""
        m_quest_feedback = ""
        m_loc_code = ""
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
    Public Property quest_code() As String
        Get
            Return m_quest_code
        End Get
        Set(ByVal Value As String)
            m_quest_code = Value
        End Set
    End Property
    Public Property quest_feedback() As String
        Get
            Return m_quest_feedback
        End Get
        Set(ByVal Value As String)
            m_quest_feedback = Value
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
End Class
