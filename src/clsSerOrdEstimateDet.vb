''' <summary>
''' Holds one estimate line for an order: ord_no and line_no, together with symptom, fault and part
''' codes, quantities, a spares charge, billing flags, and location and model codes. Every value is
''' a String, quantities and money included. Each property simply stores or returns its field, so
''' the object carries whatever text it receives, with no conversion, range check or arithmetic. It
''' has no members beyond the constructor and these accessors.
''' </summary>
Public Class clsSerOrdEstimateDet
    ''' <summary>
    ''' line_no is text, so comparing two lines' numbers without converting them first is a string
    ''' comparison: "10" sorts before "9".
    ''' </summary>
    Private m_line_no As String
    Private m_ord_no As String
    Private m_sympt_code As String
    Private m_fault_code As String
    Private m_part_code As String
    Private m_key_repair As String
    ''' <summary>
    ''' qty_estimate, qty_received and spares_charge are Strings, not numbers. Any text is accepted,
    ''' an empty string is the unset value, and parsing is left to the code that reads them. Nothing
    ''' keeps qty_received at or below qty_estimate.
    ''' </summary>
    Private m_qty_estimate As String
    Private m_qty_received As String
    Private m_spares_charge As String
    Private m_CCT As String
    Private m_repair_module As String
    ''' <summary>
    ''' chargeable, show_in_bill, billing_type and active accept any string; the class enforces no
    ''' set of allowed values such as Y or N.
    ''' </summary>
    Private m_chargeable As String
    Private m_show_in_bill As String
    Private m_billing_type As String
    Private m_active As String
    Private m_loc_code As String
    Private m_model_code As String

    ''' <summary>
    ''' All seventeen fields are Strings and each is set to "" here, so no property of a new
    ''' instance ever returns Nothing.
    ''' </summary>
    Sub New()
        m_line_no = ""
        m_ord_no = ""
        m_sympt_code = ""
        m_fault_code = ""
        m_part_code = ""
        m_key_repair = ""
        m_qty_estimate = ""
        m_qty_received = ""
        m_spares_charge = ""
        m_CCT = ""
        m_repair_module = ""
        m_chargeable = ""
        m_show_in_bill = ""
        m_billing_type = ""
        m_active = ""
        m_loc_code = ""
        m_model_code = ""
    End Sub
    Public Property line_no() As String
        Get
            Return m_line_no
        End Get
        Set(ByVal Value As String)
            m_line_no = Value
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
    Public Property sympt_code() As String
        Get
            Return m_sympt_code
        End Get
        Set(ByVal Value As String)
            m_sympt_code = Value
        End Set
    End Property
    Public Property fault_code() As String
        Get
            Return m_fault_code
        End Get
        Set(ByVal Value As String)
            m_fault_code = Value
        End Set
    End Property
    Public Property part_code() As String
        Get
            Return m_part_code
        End Get
        Set(ByVal Value As String)
            m_part_code = Value
        End Set
    End Property
    Public Property key_repair() As String
        Get
            Return m_key_repair
        End Get
        Set(ByVal Value As String)
            m_key_repair = Value
        End Set
    End Property
    Public Property qty_estimate() As String
        Get
            Return m_qty_estimate
        End Get
        Set(ByVal Value As String)
            m_qty_estimate = Value
        End Set
    End Property
    Public Property qty_received() As String
        Get
            Return m_qty_received
        End Get
        Set(ByVal Value As String)
            m_qty_received = Value
        End Set
    End Property
    Public Property spares_charge() As String
        Get
            Return m_spares_charge
        End Get
        Set(ByVal Value As String)
            m_spares_charge = Value
        End Set
    End Property
    Public Property CCT() As String
        Get
            Return m_CCT
        End Get
        Set(ByVal Value As String)
            m_CCT = Value
        End Set
    End Property
    Public Property repair_module() As String
        Get
            Return m_repair_module
        End Get
        Set(ByVal Value As String)
            m_repair_module = Value
        End Set
    End Property
    Public Property chargeable() As String
        Get
            Return m_chargeable
        End Get
        Set(ByVal Value As String)
            m_chargeable = Value
        End Set
    End Property
    Public Property show_in_bill() As String
        Get
            Return m_show_in_bill
        End Get
        Set(ByVal Value As String)
            m_show_in_bill = Value
        End Set
    End Property
    Public Property billing_type() As String
        Get
            Return m_billing_type
        End Get
        Set(ByVal Value As String)
            m_billing_type = Value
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
    Public Property loc_code() As String
        Get
            Return m_loc_code
        End Get
        Set(ByVal Value As String)
            m_loc_code = Value
        End Set
    End Property
    Public Property model_code() As String
        Get
            Return m_model_code
        End Get
        Set(ByVal Value As String)
            m_model_code = Value
        End Set
    End Property
End Class
