''' <summary>
''' Data record for one warranty entry.
''' </summary>
Public Class clsWarrantyMaster


    ''' <summary>
    ''' Each field backs the property of the same name with a plain get and set. In this class the
    ''' constructor comes after all the properties.
    ''' </summary>
    Private m_mobile_slno As String
    Private m_loc_code As String
    Private m_stk_code As String
    Private m_model_code As String
    Private m_mobile_type As String
    Private m_fcc_set As String
    ''' <summary>
    ''' void_wty is text, so any flag it carries is whatever the caller supplies; no value set is
    ''' enforced.
    ''' </summary>
    Private m_void_wty As String
    ''' <summary>
    ''' wty_val starts at 0 and has no range check in this record.
    ''' </summary>
    Private m_wty_val As Integer
    ''' <summary>
    ''' The warranty dates are Date values, unlike the calibration dates in the tool records, which
    ''' are strings.
    ''' </summary>
    Private m_wty_start_dt As Date
    Private m_wty_end_dt As Date
    ''' <summary>
    ''' The three document numbers are held as text and start as "". No format or cross-reference
    ''' check applies.
    ''' </summary>
    Private m_last_sal_inv_no As String
    Private m_last_ser_inv_no As String
    Private m_last_ser_ord_no As String
    Private m_upd_by As String
    Private m_upd_dt As Date
    '======================================
    Public Property mobile_slno() As String
        Get
            Return m_mobile_slno
        End Get
        Set(ByVal value As String)
            m_mobile_slno = value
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

    Public Property stk_code() As String
        Get
            Return m_stk_code
        End Get
        Set(ByVal value As String)
            m_stk_code = value
        End Set
    End Property

    Public Property model_code() As String
        Get
            Return m_model_code
        End Get
        Set(ByVal value As String)
            m_model_code = value
        End Set
    End Property

    Public Property mobile_type() As String
        Get
            Return m_mobile_type
        End Get
        Set(ByVal value As String)
            m_mobile_type = value
        End Set
    End Property

    Public Property fcc_set() As String
        Get
            Return m_fcc_set
        End Get
        Set(ByVal value As String)
            m_fcc_set = value
        End Set
    End Property

    Public Property void_wty() As String
        Get
            Return m_void_wty
        End Get
        Set(ByVal value As String)
            m_void_wty = value
        End Set
    End Property

    ''' <summary>
    ''' wty_val is not derived from, and does not update, the date range. For example, setting
    ''' wty_val to 12 leaves wty_start_dt and wty_end_dt unchanged.
    ''' </summary>
    Public Property wty_val() As Integer
        Get
            Return m_wty_val
        End Get
        Set(ByVal value As Integer)
            m_wty_val = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here checks that the start date falls on or before the end date.
    ''' </summary>
    Public Property wty_start_dt() As Date
        Get
            Return m_wty_start_dt
        End Get
        Set(ByVal value As Date)
            m_wty_start_dt = value
        End Set
    End Property

    ''' <summary>
    ''' wty_end_dt may be set earlier than wty_start_dt. A duration computed as wty_end_dt minus
    ''' wty_start_dt is then a negative TimeSpan: an end two days before the start gives -2 days.
    ''' </summary>
    Public Property wty_end_dt() As Date
        Get
            Return m_wty_end_dt
        End Get
        Set(ByVal value As Date)
            m_wty_end_dt = value
        End Set
    End Property

    Public Property last_sal_inv_no() As String
        Get
            Return m_last_sal_inv_no
        End Get
        Set(ByVal value As String)
            m_last_sal_inv_no = value
        End Set
    End Property

    Public Property last_ser_inv_no() As String
        Get
            Return m_last_ser_inv_no
        End Get
        Set(ByVal value As String)
            m_last_ser_inv_no = value
        End Set
    End Property

    Public Property last_ser_ord_no() As String
        Get
            Return m_last_ser_ord_no
        End Get
        Set(ByVal value As String)
            m_last_ser_ord_no = value
        End Set
    End Property


    ''' <summary>
    ''' upd_by starts as "" and is set independently of upd_dt, so a record can carry a name with an
    ''' unset date.
    ''' </summary>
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

    ''' <summary>
    ''' All strings start as "". wty_start_dt, wty_end_dt and upd_dt stay Date.MinValue until set,
    ''' so an unset range reads with both ends at Date.MinValue.
    ''' </summary>
    Public Sub New()
        ' The constructor sets only the string fields. wty_val is never assigned here and keeps
        ' its default value of 0.
        Me.mobile_slno = ""
        Me.loc_code = ""
        Me.stk_code = ""
        Me.model_code = ""
        Me.mobile_type = ""
        Me.fcc_set = ""
        Me.void_wty = ""
        Me.last_sal_inv_no = ""
        Me.last_ser_inv_no = ""
        Me.last_ser_ord_no = ""
        Me.upd_by = ""
    End Sub
End Class
