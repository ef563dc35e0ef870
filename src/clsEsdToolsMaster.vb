''' <summary>
''' Data record for one ESD tool, with its total and allocated quantities.
''' </summary>
Public Class clsEsdToolsMaster

    ''' <summary>
    ''' Each private field backs the public property of the same name. The getters and setters only
    ''' read and store the value, so any value is kept as given, including Nothing and negative
    ''' quantities.
    ''' </summary>
    Private m_esd_tool_no As String
    Private m_tool_type As String
    Private m_esd_tool_desc As String
    Private m_model As String
    Private m_info_product As String
    Private m_remarks As String
    ''' <summary>
    ''' Quantities are Long. The constructor sets both to 0, and nothing here relates alloc_qty to
    ''' total_qty.
    ''' </summary>
    Private m_total_qty As Long
    Private m_alloc_qty As Long
    Private m_created_by As String
    Private m_created_dt As Date
    Private m_upd_by As String
    Private m_upd_dt As Date

    ''' <summary>
    ''' created_dt and upd_dt are not set and stay Date.MinValue.
    ''' </summary>
    Public Sub New()
        ' The constructor assigns through the properties rather than the fields. Because the
        ' setters only store the value, the result is the same, but any logic later added to a
        ' setter would also run here on every new record.
        Me.esd_tool_no = ""
        Me.tool_type = ""
        Me.esd_tool_desc = ""
        Me.model = ""
        Me.info_product = ""
        Me.remarks = ""
        Me.total_qty = 0
        Me.alloc_qty = 0
        ' created_by and upd_by start as "", so a fresh record can be compared or joined without a
        ' Nothing check. A caller can still set them to Nothing afterwards.
        Me.created_by = ""
        Me.upd_by = ""
    End Sub

    Public Property esd_tool_no() As String
        Get
            Return m_esd_tool_no
        End Get
        Set(ByVal value As String)
            m_esd_tool_no = value
        End Set
    End Property

    Public Property tool_type() As String
        Get
            Return m_tool_type
        End Get
        Set(ByVal value As String)
            m_tool_type = value
        End Set
    End Property

    Public Property esd_tool_desc() As String
        Get
            Return m_esd_tool_desc
        End Get
        Set(ByVal value As String)
            m_esd_tool_desc = value
        End Set
    End Property

    Public Property model() As String
        Get
            Return m_model
        End Get
        Set(ByVal value As String)
            m_model = value
        End Set
    End Property

    Public Property info_product() As String
        Get
            Return m_info_product
        End Get
        Set(ByVal value As String)
            m_info_product = value
        End Set
    End Property

    Public Property remarks() As String
        Get
            Return m_remarks
        End Get
        Set(ByVal value As String)
            m_remarks = value
        End Set
    End Property

    Public Property total_qty() As Long
        Get
            Return m_total_qty
        End Get
        Set(ByVal value As Long)
            m_total_qty = value
        End Set
    End Property

    ''' <summary>
    ''' alloc_qty accepts any Long. A negative value, or one above total_qty, is stored unchanged:
    ''' for example, total_qty 5 with alloc_qty 7 reads back as 5 and 7.
    ''' </summary>
    Public Property alloc_qty() As Long
        Get
            Return m_alloc_qty
        End Get
        Set(ByVal value As Long)
            m_alloc_qty = value
        End Set
    End Property

    Public Property created_by() As String
        Get
            Return m_created_by
        End Get
        Set(ByVal value As String)
            m_created_by = value
        End Set
    End Property

    ''' <summary>
    ''' No other default is applied to the date fields, so a caller can tell an unset created_dt or
    ''' upd_dt apart by comparing it with Date.MinValue.
    ''' </summary>
    Public Property created_dt() As Date
        Get
            Return m_created_dt
        End Get
        Set(ByVal value As Date)
            m_created_dt = value
        End Set
    End Property

    Public Property upd_by() As String
        Get
            Return m_upd_by
        End Get
        Set(ByVal value As String)
            m_upd_by = value
        End Set
    End Property

    Public Property upd_dt() As Date
        Get
            Return m_upd_dt
        End Get
        Set(ByVal value As Date)
            m_upd_dt = value
        End Set
    End Property

End Class
