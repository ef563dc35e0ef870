''' <summary>
''' Holds one order record as a flat set of properties. They cover identity and customer, stock and
''' mobile_slno, status text, up to four symptom code and description pairs, delivery and workshop
''' locations, driver and logistics details with their dates, quality and swap status, technician
''' codes, ord_no_prev and ord_no_new, an Integer status, and audit fields. Each property stores or
''' returns its backing field unchanged, and nothing is validated or persisted here. The constructor
''' gives most String fields "" and both Integers 0; a few fields start as Nothing or at
''' Date.MinValue.
''' </summary>
Public Class clsSerOrder
    Private m_ord_no As String
    Private m_trn_dt As Date
    ''' <summary>
    ''' custm_code is an Integer while the other codes are Strings, so a new order holds 0 here
    ''' rather than "".
    ''' </summary>
    Private m_custm_code As Integer
    Private m_billing_type As String
    ''' <summary>
    ''' stk_code and stk_desc are stored separately: changing the code does not update the
    ''' description.
    ''' </summary>
    Private m_stk_code As String
    Private m_stk_desc As String
    Private m_mobile_slno As String
    Private m_model_code As String
    ''' <summary>
    ''' ser_sts is a String and status is an Integer. Both exist side by side, and neither is
    ''' derived from the other.
    ''' </summary>
    Private m_ser_sts As String
    Private m_estimate As String
    Private m_loaner_slno As String
    Private m_rpt_problem As String
    ''' <summary>
    ''' The four symptom slots are numbered pairs, sympt_codeN with sympt_descN. The class does not
    ''' keep a code and its description consistent, so set both of a pair together.
    ''' </summary>
    Private m_sympt_code1 As String
    Private m_sympt_desc1 As String
    Private m_sympt_code2 As String
    Private m_sympt_desc2 As String
    Private m_sympt_code3 As String
    Private m_sympt_desc3 As String
    Private m_sympt_code4 As String
    Private m_sympt_desc4 As String
    ''' <summary>
    ''' loc_code_deliv is separate from loc_code; the two may differ, and neither is derived from
    ''' the other.
    ''' </summary>
    Private m_loc_code_deliv As String
    Private m_wksp_code As String
    ''' <summary>
    ''' trn_dt, fwd_drv_alloc_dt, logistic_in_dt and logistic_out_dt are not set in the constructor,
    ''' so they start at Date.MinValue.
    ''' </summary>
    Private m_fwd_drv_alloc_dt As Date
    Private m_fwd_drv As String
    Private m_ret_drv As String
    Private m_atchmt As String
    Private m_logistic_rmk As String
    Private m_logistic_in_dt As Date
    Private m_logistic_out_dt As Date
    Private m_remarks As String
    ''' <summary>
    ''' clsSerOrdEstimateHdr also has a qlty_approved_status. Each object keeps its own copy, and
    ''' nothing here synchronizes the two.
    ''' </summary>
    Private m_qlty_approved_status As String
    Private m_swap_status As String
    Private m_cross_sel_req As String
    Private m_wksp_rmk As String
    Private m_tech_code As String
    Private m_ime_tech_code As String
    Private m_loc_code As String
    Private m_user_code As String
    ''' <summary>
    ''' ord_no_prev and ord_no_new hold other order numbers as plain text. No check ties them to an
    ''' existing order or stops an order from naming itself.
    ''' </summary>
    Private m_ord_no_prev As String
    Private m_ord_no_new As String
    ''' <summary>
    ''' status is an Integer here while clsSerOrderStatus.status is a String, so a value moving
    ''' between them changes type: 3 here becomes "3" there.
    ''' </summary>
    Private m_status As Integer
    Private m_backupreq As String
    Private m_created_by As String
    Private m_created_dt As Date
    Private m_upd_by As String
    Private m_upd_dt As Date
    ''' <summary>
    ''' bt_no is not assigned in the constructor, so unlike most String fields it reads as Nothing
    ''' on a new instance, and string methods called on it need a null check first.
    ''' </summary>
    Private m_bt_no As String
    ''' <summary>
    ''' deliv_date is kept as a String, unlike the Date fields, so setting it does no date parsing
    ''' or validation. It is also left unassigned, so a new instance returns Nothing for it.
    ''' </summary>
    Private m_deliv_date As String

    Sub New()
        m_ord_no = ""
        m_loc_code = ""
        m_user_code = ""

        ' Assigning Nothing to an Integer stores 0, so custm_code starts exactly as if 0 had been
        ' written.
        m_custm_code = Nothing
        m_billing_type = ""
        m_stk_code = ""
        m_stk_desc = ""
        m_mobile_slno = ""
        m_model_code = ""
        m_ser_sts = ""
        m_estimate = ""
        m_backupreq = ""
        m_loaner_slno = ""
        m_rpt_problem = ""
        m_sympt_code1 = ""
        m_sympt_desc1 = ""
        m_sympt_code2 = ""
        m_sympt_desc2 = ""
        m_sympt_code3 = ""
        m_sympt_desc3 = ""
        m_sympt_code4 = ""
        m_sympt_desc4 = ""
        m_loc_code_deliv = ""
        m_wksp_code = ""
        m_fwd_drv = ""
        m_ret_drv = ""
        m_atchmt = ""
        m_logistic_rmk = ""
        m_remarks = ""
        m_qlty_approved_status = ""
        m_swap_status = ""
        m_cross_sel_req = ""
        m_wksp_rmk = ""
        m_tech_code = ""
        m_ime_tech_code = ""
        m_ord_no_prev = ""
        m_ord_no_new = ""
        ' As with custm_code, Nothing becomes 0 for the Integer status, so a fresh order's status
        ' reads 0.
        m_status = Nothing
        m_created_by = ""
        ' This text is converted to a Date when the constructor runs. Midnight with no date part
        ' gives Date.MinValue, the same value the unassigned Date fields hold, so created_dt and
        ' trn_dt compare equal on a new instance.
        m_created_dt = "12:00:00 AM"
        m_upd_by = ""
        m_upd_dt = "12:00:00 AM"
    End Sub
    Public Property created_by() As String
        Get
            Return m_created_by
        End Get
        Set(ByVal Value As String)
            m_created_by = Value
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
    Public Property created_dt() As Date
        Get
            Return m_created_dt
        End Get
        Set(ByVal Value As Date)
            m_created_dt = Value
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
    Public Property trn_dt() As Date
        Get
            Return m_trn_dt
        End Get
        Set(ByVal Value As Date)
            m_trn_dt = Value
        End Set
    End Property
    Public Property custm_code() As Integer
        Get
            Return m_custm_code
        End Get
        Set(ByVal Value As Integer)
            m_custm_code = Value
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
    Public Property loc_code() As String
        Get
            Return m_loc_code
        End Get
        Set(ByVal Value As String)
            m_loc_code = Value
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
    Public Property stk_code() As String
        Get
            Return m_stk_code
        End Get
        Set(ByVal Value As String)
            m_stk_code = Value
        End Set
    End Property
    Public Property stk_desc() As String
        Get
            Return m_stk_desc
        End Get
        Set(ByVal Value As String)
            m_stk_desc = Value
        End Set
    End Property
    Public Property mobile_slno() As String
        Get
            Return m_mobile_slno
        End Get
        Set(ByVal Value As String)
            m_mobile_slno = Value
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
    Public Property ser_sts() As String
        Get
            Return m_ser_sts
        End Get
        Set(ByVal Value As String)
            m_ser_sts = Value
        End Set
    End Property
    Public Property estimate() As String
        Get
            Return m_estimate
        End Get
        Set(ByVal Value As String)
            m_estimate = Value
        End Set
    End Property
    Public Property backupreq() As String
        Get
            Return m_backupreq
        End Get
        Set(ByVal Value As String)
            m_backupreq = Value
        End Set
    End Property

    Public Property loaner_slno() As String
        Get
            Return m_loaner_slno
        End Get
        Set(ByVal Value As String)
            m_loaner_slno = Value
        End Set
    End Property
    Public Property rpt_problem() As String
        Get
            Return m_rpt_problem
        End Get
        Set(ByVal Value As String)
            m_rpt_problem = Value
        End Set
    End Property
    Public Property sympt_code1() As String
        Get
            Return m_sympt_code1
        End Get
        Set(ByVal Value As String)
            m_sympt_code1 = Value
        End Set
    End Property
    Public Property sympt_desc1() As String
        Get
            Return m_sympt_desc1
        End Get
        Set(ByVal Value As String)
            m_sympt_desc1 = Value
        End Set
    End Property
    Public Property sympt_code2() As String
        Get
            Return m_sympt_code2
        End Get
        Set(ByVal Value As String)
            m_sympt_code2 = Value
        End Set
    End Property
    Public Property sympt_desc2() As String
        Get
            Return m_sympt_desc2
        End Get
        Set(ByVal Value As String)
            m_sympt_desc2 = Value
        End Set
    End Property
    Public Property sympt_code3() As String
        Get
            Return m_sympt_code3
        End Get
        Set(ByVal Value As String)
            m_sympt_code3 = Value
        End Set
    End Property
    Public Property sympt_desc3() As String
        Get
            Return m_sympt_desc3
        End Get
        Set(ByVal Value As String)
            m_sympt_desc3 = Value
        End Set
    End Property
    Public Property sympt_code4() As String
        Get
            Return m_sympt_code4
        End Get
        Set(ByVal Value As String)
            m_sympt_code4 = Value
        End Set
    End Property
    Public Property sympt_desc4() As String
        Get
            Return m_sympt_desc4
        End Get
        Set(ByVal Value As String)
            m_sympt_desc4 = Value
        End Set
    End Property
    Public Property loc_code_deliv() As String
        Get
            Return m_loc_code_deliv
        End Get
        Set(ByVal Value As String)
            m_loc_code_deliv = Value
        End Set
    End Property
    Public Property wksp_code() As String
        Get
            Return m_wksp_code
        End Get
        Set(ByVal Value As String)
            m_wksp_code = Value
        End Set
    End Property
    Public Property fwd_drv_alloc_dt() As Date
        Get
            Return m_fwd_drv_alloc_dt
        End Get
        Set(ByVal Value As Date)
            m_fwd_drv_alloc_dt = Value
        End Set
    End Property
    Public Property fwd_drv() As String
        Get
            Return m_fwd_drv
        End Get
        Set(ByVal Value As String)
            m_fwd_drv = Value
        End Set
    End Property
    Public Property ret_drv() As String
        Get
            Return m_ret_drv
        End Get
        Set(ByVal Value As String)
            m_ret_drv = Value
        End Set
    End Property
    Public Property atchmt() As String
        Get
            Return m_atchmt
        End Get
        Set(ByVal Value As String)
            m_atchmt = Value
        End Set
    End Property
    Public Property logistic_rmk() As String
        Get
            Return m_logistic_rmk
        End Get
        Set(ByVal Value As String)
            m_logistic_rmk = Value
        End Set
    End Property
    Public Property logistic_in_dt() As Date
        Get
            Return m_logistic_in_dt
        End Get
        Set(ByVal Value As Date)
            m_logistic_in_dt = Value
        End Set
    End Property
    Public Property logistic_out_dt() As Date
        Get
            Return m_logistic_out_dt
        End Get
        Set(ByVal Value As Date)
            m_logistic_out_dt = Value
        End Set
    End Property
    Public Property remarks() As String
        Get
            Return m_remarks
        End Get
        Set(ByVal Value As String)
            m_remarks = Value
        End Set
    End Property
    Public Property qlty_approved_status() As String
        Get
            Return m_qlty_approved_status
        End Get
        Set(ByVal Value As String)
            m_qlty_approved_status = Value
        End Set
    End Property
    Public Property swap_status() As String
        Get
            Return m_swap_status
        End Get
        Set(ByVal Value As String)
            m_swap_status = Value
        End Set
    End Property
    Public Property cross_sel_req() As String
        Get
            Return m_cross_sel_req
        End Get
        Set(ByVal Value As String)
            m_cross_sel_req = Value
        End Set
    End Property
    Public Property wksp_rmk() As String
        Get
            Return m_wksp_rmk
        End Get
        Set(ByVal Value As String)
            m_wksp_rmk = Value
        End Set
    End Property
    Public Property deliv_date() As String
        Get
            Return m_deliv_date
        End Get
        Set(ByVal Value As String)
            m_deliv_date = Value
        End Set
    End Property
    Public Property bt_no() As String
        Get
            Return m_bt_no
        End Get
        Set(ByVal Value As String)
            m_bt_no = Value
        End Set
    End Property

    Public Property tech_code() As String
        Get
            Return m_tech_code
        End Get
        Set(ByVal Value As String)
            m_tech_code = Value
        End Set
    End Property
    Public Property ime_tech_code() As String
        Get
            Return m_ime_tech_code
        End Get
        Set(ByVal Value As String)
            m_ime_tech_code = Value
        End Set
    End Property
    Public Property ord_no_prev() As String
        Get
            Return m_ord_no_prev
        End Get
        Set(ByVal Value As String)
            m_ord_no_prev = Value
        End Set
    End Property
    Public Property ord_no_new() As String
        Get
            Return m_ord_no_new
        End Get
        Set(ByVal Value As String)
            m_ord_no_new = Value
        End Set
    End Property
    ''' <summary>
    ''' Assigning Nothing through this property also stores 0, which matches the constructor's
    ''' default.
    ''' </summary>
    Public Property status() As Integer
        Get
            Return m_status
        End Get
        Set(ByVal Value As Integer)
            m_status = Value
        End Set
    End Property


End Class
