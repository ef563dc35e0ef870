''' <summary>
''' Holds one line of a request for a stock item and its issue. It ties line_no, req_no and ord_no
''' to a stk_code, with requested and issued quantities, who acted and when for each, technician and
''' store remarks, a location, and audit fields. Each property stores or returns its field
''' unchanged; nothing is checked or computed, and no relation between the request half and the
''' issue half is enforced.
''' </summary>
Public Class clsSerSparesReqIsu
    Private m_line_no As String
    ''' <summary>
    ''' line_no, req_no and ord_no are the only links from a line to its request and its order. All
    ''' three are free text, and no check is made that they match anything.
    ''' </summary>
    Private m_req_no As String
    Private m_ord_no As String
    Private m_stk_code As String
    ''' <summary>
    ''' req_qty and issued_qty are Strings, so nothing stops issued_qty from exceeding req_qty or
    ''' from holding non-numeric text. Compared as text, "10" &lt; "9", so convert both before
    ''' comparing.
    ''' </summary>
    Private m_req_qty As String
    ''' <summary>
    ''' req_by and req_dt describe the request, and issued_by and issued_dt describe the issue; set
    ''' each name together with its date.
    ''' </summary>
    Private m_req_by As String
    Private m_req_dt As Date
    Private m_issued_qty As String
    Private m_issued_by As String
    Private m_issued_dt As Date
    ''' <summary>
    ''' tech_rmk and str_rmk are independent remarks, and writing one leaves the other untouched.
    ''' </summary>
    Private m_tech_rmk As String
    Private m_str_rmk As String
    Private m_loc_code As String
    Private m_created_by As String
    Private m_created_dt As Date
    Private m_upd_by As String
    Private m_upd_dt As Date

    ''' <summary>
    ''' All thirteen String fields become "". The four Date fields, req_dt, issued_dt, created_dt
    ''' and upd_dt, are not set and stay at Date.MinValue, so an issue that has not been recorded
    ''' shows issued_dt at that value.
    ''' </summary>
    Sub New()
        m_line_no = ""
        m_req_no = ""
        m_ord_no = ""
        m_stk_code = ""
        m_req_qty = ""
        m_req_by = ""
        m_issued_qty = ""
        m_issued_by = ""
        m_tech_rmk = ""
        m_str_rmk = ""
        m_loc_code = ""
        m_created_by = ""
        m_upd_by = ""
    End Sub
    Public Property line_no() As String
        Get
            Return m_line_no
        End Get
        Set(ByVal Value As String)
            m_line_no = Value
        End Set
    End Property
    Public Property req_no() As String
        Get
            Return m_req_no
        End Get
        Set(ByVal Value As String)
            m_req_no = Value
        End Set
    End Property
    Public Property ord_no() As String
        Get
            Return m_ord_no
        End Get
        Set(ByVal Value As String)
            m_ord_no = Value
        End Set
    End Property
    Public Property stk_code() As String
        Get
            Return m_stk_code
        End Get
        Set(ByVal Value As String)
            m_stk_code = Value
        End Set
    End Property
    Public Property req_qty() As String
        Get
            Return m_req_qty
        End Get
        Set(ByVal Value As String)
            m_req_qty = Value
        End Set
    End Property
    Public Property req_by() As String
        Get
            Return m_req_by
        End Get
        Set(ByVal Value As String)
            m_req_by = Value
        End Set
    End Property
    Public Property req_dt() As Date
        Get
            Return m_req_dt
        End Get
        Set(ByVal Value As Date)
            m_req_dt = Value
        End Set
    End Property
    Public Property issued_qty() As String
        Get
            Return m_issued_qty
        End Get
        Set(ByVal Value As String)
            m_issued_qty = Value
        End Set
    End Property
    Public Property issued_by() As String
        Get
            Return m_issued_by
        End Get
        Set(ByVal Value As String)
            m_issued_by = Value
        End Set
    End Property
    Public Property issued_dt() As Date
        Get
            Return m_issued_dt
        End Get
        Set(ByVal Value As Date)
            m_issued_dt = Value
        End Set
    End Property
    Public Property tech_rmk() As String
        Get
            Return m_tech_rmk
        End Get
        Set(ByVal Value As String)
            m_tech_rmk = Value
        End Set
    End Property
    Public Property str_rmk() As String
        Get
            Return m_str_rmk
        End Get
        Set(ByVal Value As String)
            m_str_rmk = Value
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
