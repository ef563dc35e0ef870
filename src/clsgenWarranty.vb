' Holds one warranty record: serial, location, stock, model and type codes, two warranty date
' ranges, the last sales and service documents, and who updated it when. Each value sits in a
' private field behind a property that stores and returns it unchanged, except wty_pop, which
' exposes a date field as text.
Imports Microsoft.VisualBasic

Public Class clsgenWarranty
 
#Region "Member Variables"
    ''' <summary>
    ''' String fields start empty, so an unset code reads as "" rather than Nothing.
    ''' </summary>
    Private m_mobile_slno As String = ""
    Private m_loc_code As String = ""
    Private m_stk_code As String = ""
    Private m_model_code As String = ""
    Private m_mobile_type As String = ""
    Private m_fcc_set As String = ""
    Private m_void_wty As String = ""
    ''' <summary>
    ''' Date fields have no initializer, so each reads as Date.MinValue until assigned, and an unset
    ''' date cannot be told apart from that value.
    ''' </summary>
    Private m_wty_start_dt As Date
    Private m_wty_end_dt As Date
    Private m_last_sal_inv_no As String = ""
    Private m_last_ser_inv_no As String = ""
    Private m_last_ser_ord_no As String = ""
    Private m_upd_by As String = ""
    Private m_upd_dt As Date
    Private m_pop As Date
    Private m_wty_nol_start_dt As Date
    Private m_wty_nol_end_dt As Date
#End Region


#Region "Public Properties"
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
    Public Property wty_start_dt() As Date
        Get
            Return m_wty_start_dt
        End Get
        Set(ByVal value As Date)
            m_wty_start_dt = value
        End Set
    End Property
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
    ''' wty_nol_start_dt and wty_nol_end_dt form a second range kept apart from wty_start_dt and
    ''' wty_end_dt; nothing here checks that any start precedes its end.
    ''' </summary>
    Public Property wty_nol_start_dt() As Date
        Get
            Return m_wty_nol_start_dt
        End Get
        Set(ByVal value As Date)
            m_wty_nol_start_dt = value
        End Set
    End Property
    Public Property wty_nol_end_dt() As Date
        Get
            Return m_wty_nol_end_dt
        End Get
        Set(ByVal value As Date)
            m_wty_nol_end_dt = value
        End Set
    End Property
    ''' <summary>
    ''' Text view of the date in m_pop: CStr and CDate both follow the current culture, so text
    ''' written back under a different culture can be misread or rejected, and the setter throws
    ''' InvalidCastException for text that is not a date. When m_pop has no time of day, CStr gives
    ''' only the date part.
    ''' </summary>
    Public Property wty_pop() As String
        Get
            Return CStr(m_pop)
        End Get
        Set(ByVal value As String)
            m_pop = CDate(value)
        End Set
    End Property
#End Region


End Class
