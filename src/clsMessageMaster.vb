''' <summary>
''' Holds one message record: an Integer id, the message text, a location type, a from/to date
''' window, and audit and active fields. Each value sits behind a property that stores and returns
''' it unchanged. No logic decides whether a message is current. Comparing a date against from_dt
''' and to_dt, and filtering by loc_type, is left to callers.
''' </summary>
Public Class clsMessageMaster
    Private m_msg_id As Integer = 0
    Private m_msg As String = ""
    Private m_loc_type As String = ""
    ''' <summary>
    ''' from_dt and to_dt have no initializer and no ordering check. A window in which to_dt
    ''' precedes from_dt is stored as given, and unset bounds read as the DateTime minimum.
    ''' </summary>
    Private m_from_dt As Date
    Private m_to_dt As Date
    Private m_upd_by As String = ""
    Private m_upd_dt As Date
    Private m_created_by As String = ""
    Private m_created_dt As Date
    Private m_active As String = ""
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

    ''' <summary>
    ''' A new instance reports 0, so callers can use 0 to tell an unsaved message only if real ids
    ''' are never 0.
    ''' </summary>
    Public Property msg_id() As Integer
        Get
            Return m_msg_id
        End Get
        Set(ByVal Value As Integer)
            m_msg_id = Value
        End Set
    End Property


    Public Property msg() As String
        Get
            Return m_msg
        End Get
        Set(ByVal Value As String)
            m_msg = Value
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


    ''' <summary>
    ''' Whether to_dt is inclusive, and whether the time of day counts, is decided by the comparing
    ''' code, because the class stores full DateTime values.
    ''' </summary>
    Public Property from_dt() As Date
        Get
            Return m_from_dt
        End Get
        Set(ByVal Value As Date)
            m_from_dt = Value
        End Set
    End Property
    Public Property to_dt() As Date
        Get
            Return m_to_dt
        End Get
        Set(ByVal Value As Date)
            m_to_dt = Value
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
