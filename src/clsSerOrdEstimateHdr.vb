''' <summary>
''' Holds the header of an order's estimate: old and new software version text, service code and
''' level, four Double charges, approval and quality status, a quality failure count, an ime_status,
''' five remark fields, a sticker flag, and location, user and audit values. Each property stores or
''' returns its backing field unchanged, with no validation and no computed values. Unlike the other
''' entity classes alongside it, this one is marked Serializable. Every field is a String, Double,
''' Integer or Date, so an instance can be serialized as it stands.
''' </summary>
<Serializable()> Public Class clsSerOrdEstimateHdr
    Private m_ord_no As String
    Private m_sw_ver_old As String
    Private m_sw_ver_new As String
    Private m_ser_code As String
    Private m_ser_level As String
    ''' <summary>
    ''' spare_disc, wksp_charge, labour_charge and total_spares_charge are Doubles, so amounts are
    ''' binary floating point. For example, 0.1 + 0.2 gives 0.30000000000000004, so round before
    ''' displaying or comparing money.
    ''' </summary>
    Private m_spare_disc As Double
    Private m_wksp_charge As Double
    Private m_labour_charge As Double
    ''' <summary>
    ''' total_spares_charge is stored, not computed: nothing here derives it from the other charges
    ''' or from estimate lines, so it holds whatever value was last assigned.
    ''' </summary>
    Private m_total_spares_charge As Double
    Private m_custm_approved As String
    ''' <summary>
    ''' clsSerOrder has a qlty_approved_status of its own. Each object keeps a separate copy, and
    ''' nothing here keeps the two in step.
    ''' </summary>
    Private m_qlty_approved_status As String
    ''' <summary>
    ''' This is an Integer counter starting at 0. The setter accepts any value, negatives included,
    ''' so qlty_failed_count += 1 is a read followed by a write through the property, and the caller
    ''' must do that increment.
    ''' </summary>
    Private m_qlty_failed_count As Integer
    Private m_ime_status As String
    Private m_tech_rmk As String
    Private m_tech_ime_rmk As String
    Private m_supervisor_rmk As String
    Private m_callcenter_rmk As String
    Private m_qlty_rmk As String
    ''' <summary>
    ''' The setter accepts any string, not only Y or N, and a new instance holds "".
    ''' </summary>
    Private m_sticker_Y_N As String
    Private m_loc_code As String
    Private m_user_code As String
    Private m_created_by As String
    ''' <summary>
    ''' created_dt and upd_dt are not set by the constructor and stay at Date.MinValue until
    ''' assigned.
    ''' </summary>
    Private m_created_dt As Date
    Private m_upd_by As String
    Private m_upd_dt As Date

    ''' <summary>
    ''' Every String field becomes "", and every Double and the Integer become 0. A fresh header
    ''' therefore reads as zero charges and zero failures rather than as missing values.
    ''' </summary>
    Sub New()
        m_ord_no = ""
        m_sw_ver_old = ""
        m_sw_ver_new = ""
        m_ser_code = ""
        m_ser_level = ""
        m_spare_disc = 0
        m_wksp_charge = 0
        m_labour_charge = 0
        m_total_spares_charge = 0
        m_custm_approved = ""
        m_qlty_approved_status = ""
        m_qlty_failed_count = 0
        m_ime_status = ""
        m_tech_rmk = ""
        m_tech_ime_rmk = ""
        m_supervisor_rmk = ""
        m_callcenter_rmk = ""
        m_qlty_rmk = ""
        m_sticker_Y_N = ""
        m_loc_code = ""
        m_user_code = ""
        m_created_by = ""
        m_upd_by = ""
    End Sub
    Public Property ord_no() As String
        Get
            Return m_ord_no
        End Get
        Set(ByVal Value As String)
            m_ord_no = Value
        End Set
    End Property
    Public Property sw_ver_old() As String
        Get
            Return m_sw_ver_old
        End Get
        Set(ByVal Value As String)
            m_sw_ver_old = Value
        End Set
    End Property
    Public Property sw_ver_new() As String
        Get
            Return m_sw_ver_new
        End Get
        Set(ByVal Value As String)
            m_sw_ver_new = Value
        End Set
    End Property
    Public Property ser_code() As String
        Get
            Return m_ser_code
        End Get
        Set(ByVal Value As String)
            m_ser_code = Value
        End Set
    End Property
    Public Property ser_level() As String
        Get
            Return m_ser_level
        End Get
        Set(ByVal Value As String)
            m_ser_level = Value
        End Set
    End Property
    Public Property spare_disc() As Double
        Get
            Return m_spare_disc
        End Get
        Set(ByVal Value As Double)
            m_spare_disc = Value
        End Set
    End Property
    Public Property wksp_charge() As Double
        Get
            Return m_wksp_charge
        End Get
        Set(ByVal Value As Double)
            m_wksp_charge = Value
        End Set
    End Property
    Public Property labour_charge() As Double
        Get
            Return m_labour_charge
        End Get
        Set(ByVal Value As Double)
            m_labour_charge = Value
        End Set
    End Property
    Public Property total_spares_charge() As Double
        Get
            Return m_total_spares_charge
        End Get
        Set(ByVal Value As Double)
            m_total_spares_charge = Value
        End Set
    End Property
    Public Property custm_approved() As String
        Get
            Return m_custm_approved
        End Get
        Set(ByVal Value As String)
            m_custm_approved = Value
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
    Public Property qlty_failed_count() As Integer
        Get
            Return m_qlty_failed_count
        End Get
        Set(ByVal Value As Integer)
            m_qlty_failed_count = Value
        End Set
    End Property
    Public Property ime_status() As String
        Get
            Return m_ime_status
        End Get
        Set(ByVal Value As String)
            m_ime_status = Value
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
    Public Property tech_ime_rmk() As String
        Get
            Return m_tech_ime_rmk
        End Get
        Set(ByVal Value As String)
            m_tech_ime_rmk = Value
        End Set
    End Property
    Public Property supervisor_rmk() As String
        Get
            Return m_supervisor_rmk
        End Get
        Set(ByVal Value As String)
            m_supervisor_rmk = Value
        End Set
    End Property
    Public Property callcenter_rmk() As String
        Get
            Return m_callcenter_rmk
        End Get
        Set(ByVal Value As String)
            m_callcenter_rmk = Value
        End Set
    End Property
    Public Property qlty_rmk() As String
        Get
            Return m_qlty_rmk
        End Get
        Set(ByVal Value As String)
            m_qlty_rmk = Value
        End Set
    End Property
    Public Property sticker_Y_N() As String
        Get
            Return m_sticker_Y_N
        End Get
        Set(ByVal Value As String)
            m_sticker_Y_N = Value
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
