''' <summary>
''' Records one status event for an order at a location: a sequence number, status and department
''' text, login and logout times, and the user code. Each property stores or returns its field
''' unchanged. The constructor sets the String fields to "" and event_seq_no to 0.
''' </summary>
Public Class clsSerOrderStatus
    Private m_ord_no As String
    Private m_loc_code As String
    ''' <summary>
    ''' The class never assigns or increments event_seq_no, so the caller must supply each event's
    ''' number; two events can share the same value.
    ''' </summary>
    Private m_event_seq_no As Integer
    Private m_status As String
    Private m_department As String
    ''' <summary>
    ''' login_dt and logout_dt are not set by the constructor, so a value of Date.MinValue means
    ''' that time was never assigned.
    ''' </summary>
    Private m_login_dt As Date
    Private m_logout_dt As Date
    Private m_user_code As String

    Sub New()
        m_ord_no = ""
        m_loc_code = ""
        m_event_seq_no = 0
        m_status = ""
        m_department = ""
        m_user_code = ""

    End Sub
    Public Property ord_no() As String
        Get
            Return m_ord_no
        End Get
        Set(ByVal Value As String)
            m_ord_no = Value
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
    Public Property event_seq_no() As Integer
        Get
            Return m_event_seq_no
        End Get
        Set(ByVal Value As Integer)
            m_event_seq_no = Value
        End Set
    End Property
    Public Property status() As String
        Get
            Return m_status
        End Get
        Set(ByVal Value As String)
            m_status = Value
        End Set
    End Property
    Public Property department() As String
        Get
            Return m_department
        End Get
        Set(ByVal Value As String)
            m_department = Value
        End Set
    End Property
    Public Property login_dt() As Date
        Get
            Return m_login_dt
        End Get
        Set(ByVal Value As Date)
            m_login_dt = Value
        End Set
    End Property
    Public Property logout_dt() As Date
        Get
            Return m_logout_dt
        End Get
        Set(ByVal Value As Date)
            m_logout_dt = Value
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
End Class
