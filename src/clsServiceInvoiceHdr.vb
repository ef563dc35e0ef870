Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Imports System.Web
Imports Security.com.Security.Arch

#Region " clsServiceInvoiceHdr Class "
''' <summary>
''' Header of a service invoice, holding customer, handset, charges, payment and loyalty points. It
''' only stores values: nothing here computes grand_total from the charges and discounts, so whoever
''' sets them must keep them consistent.
''' </summary>
Public Class clsServiceInvoiceHdr

#Region " Mamber Variables "

    ''' <summary>
    ''' m_inv_no starts as an empty string rather than Nothing, so a new header reports "" for
    ''' inv_no. Nothing in this class assigns, formats or checks the invoice number.
    ''' </summary>
    Private m_inv_no As String = ""
    ''' <summary>
    ''' Date fields without an initializer start at Date.MinValue. That is below the smallest SQL
    ''' Server datetime value, so an unset date cannot be saved to a datetime column as it is.
    ''' </summary>
    Private m_trn_dt As Date
    ''' <summary>
    ''' ord_no is kept apart from inv_no, and this class enforces no link between the two.
    ''' </summary>
    Private m_ord_no As String = ""
    ''' <summary>
    ''' custm_code is an Integer here but a String in clsInvoiceSCT.
    ''' </summary>
    Private m_custm_code As Integer = 0
    Private m_custm_name As String = ""
    Private m_phone1 As String = ""
    ''' <summary>
    ''' mobile_slno and model_code identify the handset only as free text, and neither value is
    ''' validated here.
    ''' </summary>
    Private m_mobile_slno As String = ""
    Private m_model_code As String = ""
    ''' <summary>
    ''' Money amounts are Decimal, so sums of charges are exact in base ten; the detail line price
    ''' is a Double instead.
    ''' </summary>
    Private m_maintenance_disc As Decimal = 0.0
    ''' <summary>
    ''' Each charge field is independent: setting one does not change spare_charge_total,
    ''' grand_total or any other amount.
    ''' </summary>
    Private m_wksp_charge As Decimal = 0.0
    Private m_labour_charge As Decimal = 0.0
    Private m_loaner_phone_cost As Decimal = 0.0
    Private m_spare_charge_total As Decimal = 0.0
    Private m_shw_disc As Decimal = 0.0
    ''' <summary>
    ''' m_grand_total stays at 0 until it is assigned, even after charges are set. With wksp_charge
    ''' set to 5 and labour_charge to 10, grand_total still returns 0.
    ''' </summary>
    Private m_grand_total As Decimal = 0.0
    ''' <summary>
    ''' redeem_amt, redeem_pts and avail_kd are stored independently, and no conversion between
    ''' points and money is done in this class.
    ''' </summary>
    Private m_redeem_amt As Decimal = 0.0
    ''' <summary>
    ''' pmt_amt and cash are separate values, and no change or balance is derived from them. cash 20
    ''' against pmt_amt 15 leaves both exactly as given.
    ''' </summary>
    Private m_pmt_amt As Decimal = 0.0
    Private m_cash As Decimal = 0.0
    ''' <summary>
    ''' Loyalty points are whole numbers only.
    ''' </summary>
    Private m_earned_lty_pts As Integer = 0
    ''' <summary>
    ''' total_lty_pts is not updated from earned_lty_pts or redeem_pts. Setting earned_lty_pts to 10
    ''' leaves total_lty_pts at 0.
    ''' </summary>
    Private m_total_lty_pts As Integer = 0
    Private m_redeem_pts As Integer = 0
    ''' <summary>
    ''' avail_kd is Decimal while the point fields are Integer, so it can hold fractional amounts
    ''' that the point counts cannot.
    ''' </summary>
    Private m_avail_kd As Decimal = 0.0
    ''' <summary>
    ''' loaner_phone_returned and pmt_mode are text, with no fixed values enforced here.
    ''' </summary>
    Private m_loaner_phone_returned As String = ""
    Private m_pmt_mode As String = ""
    ''' <summary>
    ''' src_code and src_gp_code are plain strings, and no relation between them is checked.
    ''' </summary>
    Private m_src_code As String = ""
    Private m_src_gp_code As String = ""
    Private m_others As String = ""
    Private m_remarks As String = ""
    Private m_loc_code As String = ""
    Private m_user_code As String = ""
    ''' <summary>
    ''' This class does not stamp the audit fields created_by, created_dt, upd_by and upd_dt. The
    ''' caller must set each one, and until then they keep their defaults.
    ''' </summary>
    Private m_created_by As String = ""
    Private m_created_dt As Date
    Private m_upd_by As String = ""
    Private m_upd_dt As Date

    ''' <summary>
    ''' Unlike the other String fields, m_tech_rmk has no initializer, so tech_rmk returns Nothing
    ''' until it is set.
    ''' </summary>
    Private m_tech_rmk As String

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Every property in this region passes straight through to its field with no validation.
    ''' Setters accept Nothing for strings and negative amounts, and each getter returns exactly the
    ''' last value set.
    ''' </summary>
    Public Property inv_no() As String
        Get
            Return m_inv_no
        End Get
        Set(ByVal value As String)
            m_inv_no = value
        End Set
    End Property

    ''' <summary>
    ''' trn_dt and created_dt are separate fields; assigning one never fills in the other.
    ''' </summary>
    Public Property trn_dt() As Date
        Get
            Return m_trn_dt
        End Get
        Set(ByVal value As Date)
            m_trn_dt = value
        End Set
    End Property

    Public Property ord_no() As String
        Get
            Return m_ord_no
        End Get
        Set(ByVal value As String)
            m_ord_no = value
        End Set
    End Property

    ''' <summary>
    ''' Because custm_code is an Integer, it cannot keep leading zeros or letters. A code such as
    ''' "007" is held as 7 once converted to this type.
    ''' </summary>
    Public Property custm_code() As Integer
        Get
            Return m_custm_code
        End Get
        Set(ByVal value As Integer)
            m_custm_code = value
        End Set
    End Property

    ''' <summary>
    ''' custm_name and phone1 are stored as given; nothing here looks them up from custm_code or
    ''' keeps them in step with it.
    ''' </summary>
    Public Property custm_name() As String
        Get
            Return m_custm_name
        End Get
        Set(ByVal value As String)
            m_custm_name = value
        End Set
    End Property

    Public Property phone1() As String
        Get
            Return m_phone1
        End Get
        Set(ByVal value As String)
            m_phone1 = value
        End Set
    End Property

    Public Property mobile_slno() As String
        Get
            Return m_mobile_slno
        End Get
        Set(ByVal value As String)
            m_mobile_slno = value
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

    ''' <summary>
    ''' The sign of maintenance_disc and shw_disc is not checked. Whether a discount is subtracted
    ''' or added depends on the code that uses these values.
    ''' </summary>
    Public Property maintenance_disc() As Decimal
        Get
            Return m_maintenance_disc
        End Get
        Set(ByVal value As Decimal)
            m_maintenance_disc = value
        End Set
    End Property

    Public Property wksp_charge() As Decimal
        Get
            Return m_wksp_charge
        End Get
        Set(ByVal value As Decimal)
            m_wksp_charge = value
        End Set
    End Property

    ''' <summary>
    ''' Code that concatenates or measures tech_rmk must allow for Nothing; String.IsNullOrEmpty
    ''' treats an unset value and an empty one alike.
    ''' </summary>
    Public Property tech_rmk() As String
        Get
            Return m_tech_rmk
        End Get
        Set(ByVal value As String)
            m_tech_rmk = value
        End Set
    End Property

    Public Property labour_charge() As Decimal
        Get
            Return m_labour_charge
        End Get
        Set(ByVal value As Decimal)
            m_labour_charge = value
        End Set
    End Property

    Public Property loaner_phone_cost() As Decimal
        Get
            Return m_loaner_phone_cost
        End Get
        Set(ByVal value As Decimal)
            m_loaner_phone_cost = value
        End Set
    End Property

    ''' <summary>
    ''' spare_charge_total is an assigned value, not a running sum kept here over detail lines, so
    ''' it changes only when it is set.
    ''' </summary>
    Public Property spare_charge_total() As Decimal
        Get
            Return m_spare_charge_total
        End Get
        Set(ByVal value As Decimal)
            m_spare_charge_total = value
        End Set
    End Property

    Public Property shw_disc() As Decimal
        Get
            Return m_shw_disc
        End Get
        Set(ByVal value As Decimal)
            m_shw_disc = value
        End Set
    End Property

    ''' <summary>
    ''' Setting grand_total does not adjust pmt_amt, cash or redeem_amt, so those must be set again
    ''' if the total changes.
    ''' </summary>
    Public Property grand_total() As Decimal
        Get
            Return m_grand_total
        End Get
        Set(ByVal value As Decimal)
            m_grand_total = value
        End Set
    End Property

    Public Property redeem_amt() As Decimal
        Get
            Return m_redeem_amt
        End Get
        Set(ByVal value As Decimal)
            m_redeem_amt = value
        End Set
    End Property

    Public Property pmt_amt() As Decimal
        Get
            Return m_pmt_amt
        End Get
        Set(ByVal value As Decimal)
            m_pmt_amt = value
        End Set
    End Property
    Public Property cash() As Decimal
        Get
            Return m_cash
        End Get
        Set(ByVal value As Decimal)
            m_cash = value
        End Set
    End Property

    Public Property earned_lty_pts() As Integer
        Get
            Return m_earned_lty_pts
        End Get
        Set(ByVal value As Integer)
            m_earned_lty_pts = value
        End Set
    End Property

    Public Property total_lty_pts() As Integer
        Get
            Return m_total_lty_pts
        End Get
        Set(ByVal value As Integer)
            m_total_lty_pts = value
        End Set
    End Property

    ''' <summary>
    ''' redeem_pts can exceed total_lty_pts because neither setter compares the two. With
    ''' total_lty_pts at 50, setting redeem_pts to 80 is accepted.
    ''' </summary>
    Public Property redeem_pts() As Integer
        Get
            Return m_redeem_pts
        End Get
        Set(ByVal value As Integer)
            m_redeem_pts = value
        End Set
    End Property

    Public Property avail_kd() As Decimal
        Get
            Return m_avail_kd
        End Get
        Set(ByVal value As Decimal)
            m_avail_kd = value
        End Set
    End Property

    ''' <summary>
    ''' loaner_phone_returned is independent of loaner_phone_cost. A cost can be set while the
    ''' returned text is still "".
    ''' </summary>
    Public Property loaner_phone_returned() As String
        Get
            Return m_loaner_phone_returned
        End Get
        Set(ByVal value As String)
            m_loaner_phone_returned = value
        End Set
    End Property

    Public Property pmt_mode() As String
        Get
            Return m_pmt_mode
        End Get
        Set(ByVal value As String)
            m_pmt_mode = value
        End Set
    End Property

    Public Property src_code() As String
        Get
            Return m_src_code
        End Get
        Set(ByVal value As String)
            m_src_code = value
        End Set
    End Property

    Public Property src_gp_code() As String
        Get
            Return m_src_gp_code
        End Get
        Set(ByVal value As String)
            m_src_gp_code = value
        End Set
    End Property

    Public Property others() As String
        Get
            Return m_others
        End Get
        Set(ByVal value As String)
            m_others = value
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

    ''' <summary>
    ''' loc_code and user_code are free text, and nothing here ties user_code to created_by or
    ''' upd_by.
    ''' </summary>
    Public Property loc_code() As String
        Get
            Return m_loc_code
        End Get
        Set(ByVal value As String)
            m_loc_code = value
        End Set
    End Property

    Public Property user_code() As String
        Get
            Return m_user_code
        End Get
        Set(ByVal value As String)
            m_user_code = value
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

    ''' <summary>
    ''' upd_dt does not move forward when another property changes, so it reflects only its last
    ''' explicit assignment.
    ''' </summary>
    Public Property upd_dt() As Date
        Get
            Return m_upd_dt
        End Get
        Set(ByVal value As Date)
            m_upd_dt = value
        End Set
    End Property

#End Region

End Class
#End Region
