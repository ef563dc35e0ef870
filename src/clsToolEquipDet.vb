''' <summary>
''' Data record for one tool or piece of equipment. Calibration dates are held as strings, so no
''' parsing or range check happens here.
''' </summary>
Public Class clsToolEquipDet

    ''' <summary>
    ''' Each field backs the property of the same name with a plain get and set, and no value is
    ''' validated.
    ''' </summary>
    Private m_equip_no As String
    ''' <summary>
    ''' equip_slno exists here, but clsToolEquipAlloc has line_no and stk_alloc instead. The other
    ''' field names match, so code that copies between the two records must handle those fields
    ''' separately.
    ''' </summary>
    Private m_equip_slno As String
    Private m_equip_model_no As String
    Private m_equip_brand As String
    Private m_loc_code As String
    ''' <summary>
    ''' Stored as text, so the format is whatever the caller supplies.
    ''' </summary>
    Private m_last_calib_dt As String
    ''' <summary>
    ''' calib_due_dt is not compared with last_calib_dt, so any pair of texts is accepted.
    ''' </summary>
    Private m_calib_due_dt As String
    Private m_certf As String
    Private m_tool_user As String
    Private m_remarks As String
    Private m_upd_by As String
    Private m_upd_dt As Date
    Private m_active As String

    ''' <summary>
    ''' Every string field starts empty except last_calib_dt and calib_due_dt, which stay Nothing.
    ''' This differs from clsToolEquipAlloc, which sets those two to "" as well. upd_dt starts at
    ''' Date.MinValue.
    ''' </summary>
    Public Sub New()
        ' The constructor skips last_calib_dt and calib_due_dt, so those two properties return
        ' Nothing until they are set.
        Me.equip_no = ""
        Me.equip_slno = ""
        Me.equip_model_no = ""
        Me.equip_brand = ""
        Me.loc_code = ""
        Me.certf = ""
        Me.tool_user = ""
        Me.remarks = ""
        Me.upd_by = ""
        Me.active = ""

    End Sub

    Public Property equip_no() As String
        Get
            Return m_equip_no
        End Get
        Set(ByVal value As String)
            m_equip_no = value
        End Set
    End Property

    Public Property equip_slno() As String
        Get
            Return m_equip_slno
        End Get
        Set(ByVal value As String)
            m_equip_slno = value
        End Set
    End Property
    Public Property equip_model_no() As String
        Get
            Return m_equip_model_no
        End Get
        Set(ByVal value As String)
            m_equip_model_no = value
        End Set
    End Property

    Public Property equip_brand() As String
        Get
            Return m_equip_brand
        End Get
        Set(ByVal value As String)
            m_equip_brand = value
        End Set
    End Property
    Public Property loc_code() As String
        Get
            Return m_loc_code
        End Get
        Set(ByVal value As String)
            m_loc_code = value
        End Set
    End Property

    ''' <summary>
    ''' On a new record this returns Nothing, and Date.Parse(Nothing) throws ArgumentNullException.
    ''' Callers that parse it must test for Nothing and "" first.
    ''' </summary>
    Public Property last_calib_dt() As String
        Get
            Return m_last_calib_dt
        End Get
        Set(ByVal value As String)
            m_last_calib_dt = value
        End Set
    End Property

    Public Property calib_due_dt() As String
        Get
            Return m_calib_due_dt
        End Get
        Set(ByVal value As String)
            m_calib_due_dt = value
        End Set
    End Property

    Public Property certf() As String
        Get
            Return m_certf
        End Get
        Set(ByVal value As String)
            m_certf = value
        End Set
    End Property
    Public Property tool_user() As String
        Get
            Return m_tool_user
        End Get
        Set(ByVal value As String)
            m_tool_user = value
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
    Public Property upd_by() As String
        Get
            Return m_upd_by
        End Get
        Set(ByVal value As String)
            m_upd_by = value
        End Set
    End Property

    ''' <summary>
    ''' upd_dt reads Date.MinValue until it is set, because the constructor does not assign it.
    ''' </summary>
    Public Property upd_dt() As Date
        Get
            Return m_upd_dt
        End Get
        Set(ByVal value As Date)
            m_upd_dt = value
        End Set
    End Property
    ''' <summary>
    ''' active starts as "" and accepts any text. No flag values are enforced.
    ''' </summary>
    Public Property active() As String
        Get
            Return m_active
        End Get
        Set(ByVal value As String)
            m_active = value
        End Set
    End Property


End Class
