' Defines nine classes that only carry values between other parts of the program. Each class pairs
' private fields with public read/write properties: the getter returns the field and the setter
' overwrites it, with no validation, rounding or calculation. The classes hold no references to
' one another. A header and its detail lines (invoice, return, GSM and service invoice) are
' related only when callers put equal key strings such as inv_no, ret_no or gsm_no into both.
' Nothing is Shared, so each instance keeps its own state, properties may be set in any order, and
' an object can be reused by overwriting its values. Strings mostly start empty and numbers at
' zero; dates start either at the day of construction or at Date.MinValue.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpResponse
Imports Encryption
''' <summary>
''' Carries the values of one invoice line: line number, invoice number, stock, category, serial and
''' model codes, a promotion code, a quantity and three Decimal amounts. Beside them sit
''' cat_code_in, cat_code_not_in, wty_updated and a daily summary date and location. The class never
''' derives final_price from price, disc and qty, so whatever the caller stores is returned
''' unchanged and keeping the amounts consistent is the caller's job.
''' </summary>
Public Class clsInvoiceDetails

#Region "Private variables"
    ''' <summary>
    ''' Starts at 0, which a reader cannot tell apart from a line explicitly numbered 0.
    ''' </summary>
    Private m_line_no As Integer = 0
    ''' <summary>
    ''' This string is the only link from the line to an invoice header, since the class holds no
    ''' reference to a header object.
    ''' </summary>
    Private m_inv_no As String = String.Empty
    Private m_stk_code As String = String.Empty
    Private m_cat_code As String = String.Empty
    Private m_cat_code_in As String = String.Empty
    Private m_cat_code_not_in As String = String.Empty
    Private m_mobile_slno As String = String.Empty
    Private m_model_code As String = String.Empty
    Private m_daily_sales_summary_loc_code As String = String.Empty
    ''' <summary>
    ''' Integer, unlike the String codes above, so a code read from text must be converted before
    ''' assignment; for example CInt("12") gives 12.
    ''' </summary>
    Private m_prmt_code As Integer = 0
    Private m_qty As Integer = 0
    ''' <summary>
    ''' Multiplying qty by price mixes Integer and Decimal and yields Decimal, which keeps fractions
    ''' exact: 3 * 1.1D is exactly 3.3D.
    ''' </summary>
    Private m_price As Decimal = 0
    Private m_disc As Decimal = 0
    Private m_final_price As Decimal = 0
    ''' <summary>
    ''' Held as a single String rather than a collection, so callers decide how several line numbers
    ''' are joined or split.
    ''' </summary>
    Private m_inv_line_nos As String = String.empty
    ''' <summary>
    ''' Date.Today is read when each instance is constructed and gives that day at midnight local
    ''' time. An object created before midnight and used after it still carries the earlier day
    ''' until the property is set.
    ''' </summary>
    Private m_daily_sales_summary_dt As Date = Date.Today
    Private m_wty_updated as String = String.Empty

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Each property in this region passes straight through to its m_ field with no checks,
    ''' trimming or change notification, so a value is read back exactly as it was set.
    ''' </summary>
    Public Property line_no() As Integer
        Get
            Return Me.m_line_no
        End Get
        Set(ByVal value As integer)
            Me.m_line_no = value
        End Set
    End Property
    Public Property inv_line_nos() As String
        Get
            Return Me.m_inv_line_nos
        End Get
        Set(ByVal value As String)
            Me.m_inv_line_nos = value
        End Set
    End Property

    Public Property inv_no() As String
        Get
            Return Me.m_inv_no
        End Get
        Set(ByVal value As String)
            Me.m_inv_no = value
        End Set
    End Property

    Public Property stk_code() As String
        Get
            Return Me.m_stk_code
        End Get
        Set(ByVal value As String)
            Me.m_stk_code = value
        End Set
    End Property

    Public Property cat_code() As String
        Get
            Return Me.m_cat_code
        End Get
        Set(ByVal value As String)
            Me.m_cat_code = value
        End Set
    End Property
    Public Property cat_code_in() As String
        Get
            Return Me.m_cat_code_in
        End Get
        Set(ByVal value As String)
            Me.m_cat_code_in = value
        End Set
    End Property
    Public Property cat_code_not_in() As String
        Get
            Return Me.m_cat_code_not_in
        End Get
        Set(ByVal value As String)
            Me.m_cat_code_not_in = value
        End Set
    End Property

    Public Property mobile_slno() As String
        Get
            Return Me.m_mobile_slno
        End Get
        Set(ByVal value As String)
            Me.m_mobile_slno = value
        End Set
    End Property

    Public Property model_code() As String
        Get
            Return Me.m_model_code
        End Get
        Set(ByVal value As String)
            Me.m_model_code = value
        End Set
    End Property
    Public Property prmt_code() As Integer
        Get
            Return Me.m_prmt_code
        End Get
        Set(ByVal value As Integer)
            Me.m_prmt_code = value
        End Set
    End Property
    ''' <summary>
    ''' Zero and negative quantities are stored as given; nothing in this class rejects them.
    ''' </summary>
    Public Property qty() As Integer
        Get
            Return Me.m_qty
        End Get
        Set(ByVal value As Integer)
            Me.m_qty = value
        End Set
    End Property
    Public Property price() As Decimal
        Get
            Return Me.m_price
        End Get
        Set(ByVal value As Decimal)
            Me.m_price = value
        End Set
    End Property
    Public Property disc() As Decimal
        Get
            Return Me.m_disc
        End Get
        Set(ByVal value As Decimal)
            Me.m_disc = value
        End Set
    End Property
    ''' <summary>
    ''' Not recomputed when price, disc or qty change later; it keeps the last value assigned.
    ''' </summary>
    Public Property final_price() As Decimal
        Get
            Return Me.m_final_price
        End Get
        Set(ByVal value As Decimal)
            Me.m_final_price = value
        End Set
    End Property
    ''' <summary>
    ''' Reading this before any assignment returns the construction-day default, not Date.MinValue
    ''' as the undated fields of the other classes do.
    ''' </summary>
    Public Property daily_sales_summary_dt() As Date
        Get
            Return Me.m_daily_sales_summary_dt
        End Get
        Set(ByVal value As Date)
            Me.m_daily_sales_summary_dt = value
        End Set
    End Property
    Public Property daily_sales_summary_loc_code() As String
        Get
            Return Me.m_daily_sales_summary_loc_code
        End Get
        Set(ByVal value As String)
            Me.m_daily_sales_summary_loc_code = value
        End Set
    End Property

    Public Property wty_updated() As String
        Get
            Return Me.m_wty_updated
        End Get
        Set(ByVal value As String)
            Me.m_wty_updated = value
        End Set
    End Property
#End Region

End Class


''' <summary>
''' Holds one summary result: a date and location, the two category code strings also found on
''' clsInvoiceDetails, four Decimal totals and a DataSet for a breakdown. Totals are stored, not
''' summed here, so they stay at zero until callers assign them.
''' </summary>
Public Class clsDailySalesSummary

#Region "Private variables"
    Private m_cat_code_in As String = String.Empty
    Private m_cat_code_not_in As String = String.Empty
    Private m_daily_sales_summary_dt As Date = Date.Today
    Private m_daily_sales_summary_loc_code As String = String.Empty
    Private m_sum_total As Decimal = 0
    Private m_shw_disc_total As Decimal = 0
    ''' <summary>
    ''' Has no initializer, but a Decimal field still starts at 0, the same as the totals around it.
    ''' </summary>
    Private m_tot_disc_total As Decimal
    Private m_redeem_total As Decimal = 0
    ''' <summary>
    ''' Starts as Nothing, so reading breakup_list before assignment and then touching its Tables
    ''' throws NullReferenceException.
    ''' </summary>
    Private m_breakup_list As DataSet
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Same name and type as on clsInvoiceDetails, but the two objects share nothing, so a value
    ''' must be copied across explicitly.
    ''' </summary>
    Public Property cat_code_in() As String
        Get
            Return Me.m_cat_code_in
        End Get
        Set(ByVal value As String)
            Me.m_cat_code_in = value
        End Set
    End Property
    Public Property cat_code_not_in() As String
        Get
            Return Me.m_cat_code_not_in
        End Get
        Set(ByVal value As String)
            Me.m_cat_code_not_in = value
        End Set
    End Property
    Public Property daily_sales_summary_dt() As Date
        Get
            Return Me.m_daily_sales_summary_dt
        End Get
        Set(ByVal value As Date)
            Me.m_daily_sales_summary_dt = value
        End Set
    End Property
    Public Property daily_sales_summary_loc_code() As String
        Get
            Return Me.m_daily_sales_summary_loc_code
        End Get
        Set(ByVal value As String)
            Me.m_daily_sales_summary_loc_code = value
        End Set
    End Property
    ''' <summary>
    ''' The four totals are independent fields; sum_total is not reduced by the discount or redeem
    ''' totals inside this class.
    ''' </summary>
    Public Property sum_total() As Decimal
        Get
            Return Me.m_sum_total
        End Get
        Set(ByVal value As Decimal)
            Me.m_sum_total = value
        End Set
    End Property
    Public Property shw_disc_total() As Decimal
        Get
            Return Me.m_shw_disc_total
        End Get
        Set(ByVal value As Decimal)
            Me.m_shw_disc_total = value
        End Set
    End Property
    Public Property tot_disc_total() As Decimal
        Get
            Return Me.m_tot_disc_total
        End Get
        Set(ByVal value As Decimal)
            Me.m_tot_disc_total = value
        End Set
    End Property
    Public Property redeem_total() As Decimal
        Get
            Return Me.m_redeem_total
        End Get
        Set(ByVal value As Decimal)
            Me.m_redeem_total = value
        End Set
    End Property
    ''' <summary>
    ''' DataSet is a reference type, so the getter hands out the same object the setter received.
    ''' Tables changed through one reference are seen by every holder of that object.
    ''' </summary>
    Public Property breakup_list() As DataSet
        Get
            Return Me.m_breakup_list
        End Get
        Set(ByVal value As DataSet)
            Me.m_breakup_list = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Carries header values for a return: return number, date, invoice number, customer code, discount
''' type, Decimal reversal amounts, Integer loyalty point counts, remarks, and location and user
''' each as both code and name. Nothing is derived here; total_rev_amt is not computed from the
''' other amounts.
''' </summary>
Public Class clsReturnHeader

#Region "Private variables"
    Private m_ret_no As String = String.Empty
    ''' <summary>
    ''' No initializer, so an unset trn_dt reads as Date.MinValue, which callers can compare against
    ''' to tell that no date was assigned.
    ''' </summary>
    Private m_trn_dt As Date
    Private m_custm_inv_no As String = String.Empty
    Private m_disc_type As Short = 0
    Private m_custm_code As Integer = 0
    ''' <summary>
    ''' No initializer, but a Decimal starts at 0 like the explicitly zeroed amounts below.
    ''' </summary>
    Private m_shw_disc_reversal As Decimal
    Private m_total_disc_reversal As Decimal = 0
    Private m_unredeem As Decimal = 0
    Private m_total_rev_amt As Decimal = 0
    ''' <summary>
    ''' Point counts are Integer while the reversal amounts are Decimal; an expression mixing them
    ''' yields Decimal, e.g. 150 + 2.5D gives 152.5D.
    ''' </summary>
    Private m_lost_lty_pts As Integer = 0
    Private m_avail_lty_pts As Integer = 0
    Private m_unredeem_pts As Integer = 0
    Private m_remarks As String = String.Empty
    Private m_loc_code As String = String.Empty
    Private m_user_code As String = String.Empty
    ''' <summary>
    ''' The names are stored next to loc_code and user_code, but nothing here keeps a name in step
    ''' with its code, so changing one leaves the other as it was.
    ''' </summary>
    Private m_loc_name As String = String.Empty
    Private m_user_name As String = String.Empty


#End Region

#Region "Public Properties"

    Public Property ret_no() As String
        Get
            Return Me.m_ret_no
        End Get
        Set(ByVal value As String)
            Me.m_ret_no = value
        End Set
    End Property
    Public Property trn_dt() As Date
        Get
            Return Me.m_trn_dt
        End Get
        Set(ByVal value As Date)
            Me.m_trn_dt = value
        End Set
    End Property
    Public Property custm_inv_no() As String
        Get
            Return Me.m_custm_inv_no
        End Get
        Set(ByVal value As String)
            Me.m_custm_inv_no = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 0, which is indistinguishable from a customer whose code really is 0.
    ''' </summary>
    Public Property custm_code() As Integer
        Get
            Return Me.m_custm_code
        End Get
        Set(ByVal value As Integer)
            Me.m_custm_code = value
        End Set
    End Property
    Public Property shw_disc_reversal() As Decimal
        Get
            Return Me.m_shw_disc_reversal
        End Get
        Set(ByVal value As Decimal)
            Me.m_shw_disc_reversal = value
        End Set
    End Property
    Public Property total_disc_reversal() As Decimal
        Get
            Return Me.m_total_disc_reversal
        End Get
        Set(ByVal value As Decimal)
            Me.m_total_disc_reversal = value
        End Set
    End Property
    Public Property unredeem() As Decimal
        Get
            Return Me.m_unredeem
        End Get
        Set(ByVal value As Decimal)
            Me.m_unredeem = value
        End Set
    End Property
    Public Property total_rev_amt() As Decimal
        Get
            Return Me.m_total_rev_amt
        End Get
        Set(ByVal value As Decimal)
            Me.m_total_rev_amt = value
        End Set
    End Property
    Public Property lost_lty_pts() As Integer
        Get
            Return Me.m_lost_lty_pts
        End Get
        Set(ByVal value As Integer)
            Me.m_lost_lty_pts = value
        End Set
    End Property
    Public Property avail_lty_pts() As Integer
        Get
            Return Me.m_avail_lty_pts
        End Get
        Set(ByVal value As Integer)
            Me.m_avail_lty_pts = value
        End Set
    End Property
    Public Property unredeem_pts() As Integer
        Get
            Return Me.m_unredeem_pts
        End Get
        Set(ByVal value As Integer)
            Me.m_unredeem_pts = value
        End Set
    End Property
    Public Property remarks() As String
        Get
            Return Me.m_remarks
        End Get
        Set(ByVal value As String)
            Me.m_remarks = value
        End Set
    End Property
    Public Property loc_code() As String
        Get
            Return Me.m_loc_code
        End Get
        Set(ByVal value As String)
            Me.m_loc_code = value
        End Set
    End Property

    Public Property user_code() As String
        Get
            Return Me.m_user_code
        End Get
        Set(ByVal value As String)
            Me.m_user_code = value
        End Set
    End Property


    Public Property loc_name() As String
        Get
            Return Me.m_loc_name
        End Get
        Set(ByVal value As String)
            Me.m_loc_name = value
        End Set
    End Property
    Public Property user_name() As String
        Get
            Return Me.m_user_name
        End Get
        Set(ByVal value As String)
            Me.m_user_name = value
        End Set
    End Property
    ''' <summary>
    ''' Short holds -32768 to 32767, so converting a larger Integer such as 40000 to pass here
    ''' raises OverflowException before the setter runs.
    ''' </summary>
    Public Property disc_type() As Short
        Get
            Return Me.m_disc_type
        End Get
        Set(ByVal value As Short)
            Me.m_disc_type = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Carries one returned line: the invoice line number it refers to, the return number, stock and
''' category codes, the invoiced quantity and two Decimal amounts. Neither ret_no nor inv_line_no is
''' checked against any header or invoice line by this class.
''' </summary>
Public Class clsReturnDetails

#Region "Private variables"
    Private m_inv_line_no As Integer = 0
    Private m_ret_no As String = String.Empty
    Private m_stk_code As String = String.Empty
    Private m_cat_code As String = String.Empty
    ''' <summary>
    ''' Starts at 0 and accepts any Integer, including negatives.
    ''' </summary>
    Private m_inv_qty As Integer = 0
    ''' <summary>
    ''' Both amounts are Decimal like the reversal totals on clsReturnHeader, so summing lines into
    ''' those totals needs no type conversion.
    ''' </summary>
    Private m_disc_reversal As Decimal = 0
    Private m_rev_amt As Decimal = 0
#End Region

#Region "Public Properties"

    Public Property inv_line_no() As Integer
        Get
            Return Me.m_inv_line_no
        End Get
        Set(ByVal value As Integer)
            Me.m_inv_line_no = value
        End Set
    End Property

    Public Property ret_no() As String
        Get
            Return Me.m_ret_no
        End Get
        Set(ByVal value As String)
            Me.m_ret_no = value
        End Set
    End Property

    Public Property stk_code() As String
        Get
            Return Me.m_stk_code
        End Get
        Set(ByVal value As String)
            Me.m_stk_code = value
        End Set
    End Property

    Public Property cat_code() As String
        Get
            Return Me.m_cat_code
        End Get
        Set(ByVal value As String)
            Me.m_cat_code = value
        End Set
    End Property

    Public Property inv_qty() As Integer
        Get
            Return Me.m_inv_qty
        End Get
        Set(ByVal value As Integer)
            Me.m_inv_qty = value
        End Set
    End Property

    Public Property disc_reversal() As Decimal
        Get
            Return Me.m_disc_reversal
        End Get
        Set(ByVal value As Decimal)
            Me.m_disc_reversal = value
        End Set
    End Property

    Public Property rev_amt() As Decimal
        Get
            Return Me.m_rev_amt
        End Get
        Set(ByVal value As Decimal)
            Me.m_rev_amt = value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Gathers search values: transaction and invoice numbers, a date range, customer code, name and
''' phone, an amount range, location, serial, stock, model and bill numbers. Every value except the
''' two dates is a String, so any parsing, trimming or range check happens in the code that consumes
''' this object.
''' </summary>
Public Class clsShowroomInquiry

#Region "Private variables"
    Private m_trn_no As String = String.Empty
    Private m_custm_inv_no As String = String.Empty
    ''' <summary>
    ''' Neither range date has an initializer, so each reads as Date.MinValue until set. A caller
    ''' that fills only trn_dt_to leaves trn_dt_from at Date.MinValue.
    ''' </summary>
    Private m_trn_dt_from As Date
    Private m_trn_dt_to As Date
    ''' <summary>
    ''' String here but Integer on clsReturnHeader, clsGSMHeader and clsSerInvoiceHdr, so copying
    ''' between them needs conversion, and CInt("") throws InvalidCastException.
    ''' </summary>
    Private m_custm_code As String = String.Empty
    Private m_custm_name As String = String.Empty
    Private m_custm_phone As String = String.Empty
    ''' <summary>
    ''' Amounts are kept as text, so "5" and "5.000" are different values here and "" is distinct
    ''' from "0". Comparing them as numbers needs Decimal.Parse or a similar conversion first.
    ''' </summary>
    Private m_amt_from As String = String.Empty
    Private m_amt_to As String = String.Empty
    Private m_loc_code As String = String.Empty
    Private m_mobile_slno As String = String.Empty
    Private m_stk_code As String = String.Empty
    Private m_model_code As String = String.Empty
    Private m_bill_no As String = String.Empty
#End Region

#Region "Public Properties"

    Public Property trn_no() As String
        Get
            Return Me.m_trn_no
        End Get
        Set(ByVal value As String)
            Me.m_trn_no = value
        End Set
    End Property

    Public Property custm_inv_no() As String
        Get
            Return Me.m_custm_inv_no
        End Get
        Set(ByVal value As String)
            Me.m_custm_inv_no = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing checks that trn_dt_from precedes trn_dt_to; a reversed pair is stored as given.
    ''' </summary>
    Public Property trn_dt_from() As Date
        Get
            Return Me.m_trn_dt_from
        End Get
        Set(ByVal value As Date)
            Me.m_trn_dt_from = value
        End Set
    End Property
    Public Property trn_dt_to() As Date
        Get
            Return Me.m_trn_dt_to
        End Get
        Set(ByVal value As Date)
            Me.m_trn_dt_to = value
        End Set
    End Property
    Public Property custm_code() As String
        Get
            Return Me.m_custm_code
        End Get
        Set(ByVal value As String)
            Me.m_custm_code = value
        End Set
    End Property
    Public Property custm_name() As String
        Get
            Return Me.m_custm_name
        End Get
        Set(ByVal value As String)
            Me.m_custm_name = value
        End Set
    End Property
    Public Property custm_phone() As String
        Get
            Return Me.m_custm_phone
        End Get
        Set(ByVal value As String)
            Me.m_custm_phone = value
        End Set
    End Property

    Public Property amt_from() As String
        Get
            Return Me.m_amt_from
        End Get
        Set(ByVal value As String)
            Me.m_amt_from = value
        End Set
    End Property
    Public Property amt_to() As String
        Get
            Return Me.m_amt_to
        End Get
        Set(ByVal value As String)
            Me.m_amt_to = value
        End Set
    End Property

    Public Property loc_code() As String
        Get
            Return Me.m_loc_code
        End Get
        Set(ByVal value As String)
            Me.m_loc_code = value
        End Set
    End Property

    Public Property stk_code() As String
        Get
            Return Me.m_stk_code
        End Get
        Set(ByVal value As String)
            Me.m_stk_code = value
        End Set
    End Property
    Public Property model_code() As String
        Get
            Return Me.m_model_code
        End Get
        Set(ByVal value As String)
            Me.m_model_code = value
        End Set
    End Property

    Public Property mobile_slno() As String
        Get
            Return Me.m_mobile_slno
        End Get
        Set(ByVal value As String)
            Me.m_mobile_slno = value
        End Set
    End Property

    Public Property bill_no() As String
        Get
            Return Me.m_bill_no
        End Get
        Set(ByVal value As String)
            Me.m_bill_no = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Carries header values for a GSM record: number, date, customer code, Decimal bill, paid,
''' payment, redeem, cash and avail_kd amounts, three Integer loyalty point counts, and payment
''' mode, source and source group codes each paired with a _desc text. No amount is derived from
''' another or from clsGSMDetails lines; callers assign each one.
''' </summary>
Public Class clsGSMHeader

#Region "Private variables"
    Private m_gsm_no As String = String.Empty
    ''' <summary>
    ''' An unset trn_dt reads as Date.MinValue, unlike the daily summary date, which starts at the
    ''' day of construction.
    ''' </summary>
    Private m_trn_dt As Date
    Private m_custm_code As Integer = 0
    ''' <summary>
    ''' These totals are Decimal while clsGSMDetails keeps bill_amt and paid_amt as Double. Double
    ''' to Decimal is a narrowing conversion, so assigning a Double sum here needs CDec under Option
    ''' Strict On.
    ''' </summary>
    Private m_total_bill_amt As Decimal = 0
    Private m_total_paid_amt As Decimal = 0
    Private m_pmt_amt As Decimal = 0
    Private m_redeem As Decimal = 0
    Private m_cash As Decimal = 0
    Private m_earned_lty_pts As Integer = 0
    Private m_total_lty_pts As Integer = 0
    Private m_redeem_pts As Integer = 0
    Private m_avail_kd As Decimal = 0
    ''' <summary>
    ''' Each code has a matching _desc field further down. The pair is set independently, so a new
    ''' code keeps the old description until that is set too.
    ''' </summary>
    Private m_pmt_mode As String = String.Empty
    Private m_src_code As String = String.Empty
    Private m_src_gp_code As String = String.Empty
    Private m_others As String = String.Empty
    Private m_remarks As String = String.Empty
    Private m_loc_code As String = String.Empty
    Private m_user_code As String = String.Empty
    Private m_loc_name As String = String.Empty
    Private m_user_name As String = String.Empty
    Private m_src_gp_code_desc As String = String.Empty
    Private m_src_code_desc As String = String.Empty
    Private m_pmt_mode_desc As String = String.Empty

#End Region

#Region "Public Properties"

    Public Property gsm_no() As String
        Get
            Return Me.m_gsm_no
        End Get
        Set(ByVal value As String)
            Me.m_gsm_no = value
        End Set
    End Property
    Public Property trn_dt() As Date
        Get
            Return Me.m_trn_dt
        End Get
        Set(ByVal value As Date)
            Me.m_trn_dt = value
        End Set
    End Property

    Public Property custm_code() As Integer
        Get
            Return Me.m_custm_code
        End Get
        Set(ByVal value As Integer)
            Me.m_custm_code = value
        End Set
    End Property
    Public Property total_bill_amt() As Decimal
        Get
            Return Me.m_total_bill_amt
        End Get
        Set(ByVal value As Decimal)
            Me.m_total_bill_amt = value
        End Set
    End Property
    Public Property total_paid_amt() As Decimal
        Get
            Return Me.m_total_paid_amt
        End Get
        Set(ByVal value As Decimal)
            Me.m_total_paid_amt = value
        End Set
    End Property
    Public Property pmt_amt() As Decimal
        Get
            Return Me.m_pmt_amt
        End Get
        Set(ByVal value As Decimal)
            Me.m_pmt_amt = value
        End Set
    End Property
    Public Property redeem() As Decimal
        Get
            Return Me.m_redeem
        End Get
        Set(ByVal value As Decimal)
            Me.m_redeem = value
        End Set
    End Property
    Public Property cash() As Decimal
        Get
            Return Me.m_cash
        End Get
        Set(ByVal value As Decimal)
            Me.m_cash = value
        End Set
    End Property
    Public Property earned_lty_pts() As Integer
        Get
            Return Me.m_earned_lty_pts
        End Get
        Set(ByVal value As Integer)
            Me.m_earned_lty_pts = value
        End Set
    End Property
    Public Property total_lty_pts() As Integer
        Get
            Return Me.m_total_lty_pts
        End Get
        Set(ByVal value As Integer)
            Me.m_total_lty_pts = value
        End Set
    End Property
    Public Property redeem_pts() As Integer
        Get
            Return Me.m_redeem_pts
        End Get
        Set(ByVal value As Integer)
            Me.m_redeem_pts = value
        End Set
    End Property
    ''' <summary>
    ''' Decimal here but Double on clsSerInvoiceHdr, so moving the value between the two classes
    ''' needs a conversion.
    ''' </summary>
    Public Property avail_kd() As Decimal
        Get
            Return Me.m_avail_kd
        End Get
        Set(ByVal value As Decimal)
            Me.m_avail_kd = value
        End Set
    End Property
    Public Property pmt_mode() As String
        Get
            Return Me.m_pmt_mode
        End Get
        Set(ByVal value As String)
            Me.m_pmt_mode = value
        End Set
    End Property
    Public Property src_code() As String
        Get
            Return Me.m_src_code
        End Get
        Set(ByVal value As String)
            Me.m_src_code = value
        End Set
    End Property
    Public Property src_gp_code() As String
        Get
            Return Me.m_src_gp_code
        End Get
        Set(ByVal value As String)
            Me.m_src_gp_code = value
        End Set
    End Property
    Public Property others() As String
        Get
            Return Me.m_others
        End Get
        Set(ByVal value As String)
            Me.m_others = value
        End Set
    End Property
    Public Property remarks() As String
        Get
            Return Me.m_remarks
        End Get
        Set(ByVal value As String)
            Me.m_remarks = value
        End Set
    End Property
    Public Property loc_code() As String
        Get
            Return Me.m_loc_code
        End Get
        Set(ByVal value As String)
            Me.m_loc_code = value
        End Set
    End Property
    Public Property loc_name() As String
        Get
            Return Me.m_loc_name
        End Get
        Set(ByVal value As String)
            Me.m_loc_name = value
        End Set
    End Property

    Public Property user_code() As String
        Get
            Return Me.m_user_code
        End Get
        Set(ByVal value As String)
            Me.m_user_code = value
        End Set
    End Property


    Public Property user_name() As String
        Get
            Return Me.m_user_name
        End Get
        Set(ByVal value As String)
            Me.m_user_name = value
        End Set
    End Property
    Public Property src_gp_code_desc() As String
        Get
            Return Me.m_src_gp_code_desc
        End Get
        Set(ByVal value As String)
            Me.m_src_gp_code_desc = value
        End Set
    End Property
    Public Property src_code_desc() As String
        Get
            Return Me.m_src_code_desc
        End Get
        Set(ByVal value As String)
            Me.m_src_code_desc = value
        End Set
    End Property
    Public Property pmt_mode_desc() As String
        Get
            Return Me.m_pmt_mode_desc
        End Get
        Set(ByVal value As String)
            Me.m_pmt_mode_desc = value
        End Set
    End Property
#End Region
End Class


''' <summary>
''' Carries one line of a GSM record: line number, gsm_no (which links the line to a header only by
''' equal value), bill and mobile numbers, and bill and paid amounts held as Double rather than
''' Decimal.
''' </summary>
Public Class clsGSMDetails

#Region "Private variables"
    Private m_line_no As Integer = 0
    Private m_gsm_no As String = String.Empty
    Private m_bill_no As String = String.Empty
    ''' <summary>
    ''' Stored as a String, so leading zeros such as those in "0123" survive, which they would not
    ''' in a numeric field.
    ''' </summary>
    Private m_mobile_no As String = String.Empty
    ''' <summary>
    ''' Double stores amounts like 0.1 as the nearest binary value, so sums drift slightly: 0.1 +
    ''' 0.2 gives 0.30000000000000004. Such a sum compared for equality with a Decimal header total
    ''' may not match exactly.
    ''' </summary>
    Private m_bill_amt As Double = 0
    Private m_paid_amt As Double = 0

#End Region

#Region "Public Properties"

    Public Property line_no() As Integer
        Get
            Return Me.m_line_no
        End Get
        Set(ByVal value As Integer)
            Me.m_line_no = value
        End Set
    End Property

    Public Property gsm_no() As String
        Get
            Return Me.m_gsm_no
        End Get
        Set(ByVal value As String)
            Me.m_gsm_no = value
        End Set
    End Property

    Public Property bill_no() As String
        Get
            Return Me.m_bill_no
        End Get
        Set(ByVal value As String)
            Me.m_bill_no = value
        End Set
    End Property
    Public Property mobile_no() As String
        Get
            Return Me.m_mobile_no
        End Get
        Set(ByVal value As String)
            Me.m_mobile_no = value
        End Set
    End Property
    Public Property bill_amt() As Double
        Get
            Return Me.m_bill_amt
        End Get
        Set(ByVal value As Double)
            Me.m_bill_amt = value
        End Set
    End Property
    Public Property paid_amt() As Double
        Get
            Return Me.m_paid_amt
        End Get
        Set(ByVal value As Double)
            Me.m_paid_amt = value
        End Set
    End Property


#End Region

End Class


''' <summary>
''' Carries service invoice header values: invoice and order numbers, date, customer details, serial
''' and model, several charges and discounts, a grand total, a payment split, loyalty points, a
''' loaner phone flag, payment mode and source codes, remarks, location and user. Money fields are
''' Double except redeem_amt, which is Decimal. grand_total is stored as given rather than computed
''' from the charge and discount fields.
''' </summary>
Public Class clsSerInvoiceHdr

#Region "Private variables"
    Private m_inv_no As String = String.Empty
    ''' <summary>
    ''' No initializer, so an unset trn_dt reads as Date.MinValue.
    ''' </summary>
    Private m_trn_dt As Date
    Private m_ord_no As String = String.Empty
    Private m_custm_code As Integer = 0
    Private m_custm_name As String = String.Empty
    Private m_phone1 As String = String.Empty
    Private m_mobile_slno As String = String.Empty
    Private m_model_code As String = String.Empty
    ''' <summary>
    ''' The charges and discounts are independent Doubles, and adding them gives a Double with
    ''' binary rounding. For example, 0.1 + 0.2 yields 0.30000000000000004, so an exact comparison
    ''' against an entered total can fail unless both are rounded first.
    ''' </summary>
    Private m_maintenance_disc As Double = 0
    Private m_wksp_charge As Double = 0
    Private m_labour_charge As Double = 0
    Private m_loaner_phone_cost As Double = 0
    Private m_spare_charge_total As Double = 0
    Private m_shw_disc As Double = 0
    Private m_grand_total As Double = 0
    ''' <summary>
    ''' The only Decimal money field in this class. Visual Basic widens Decimal to Double in an
    ''' expression that mixes it with the Double fields, so the result is a Double.
    ''' </summary>
    Private m_redeem_amt As Decimal = 0
    Private m_pmt_amt As Double = 0
    Private m_cash As Double = 0
    Private m_earned_lty_pts As Integer = 0
    Private m_total_lty_pts As Integer = 0
    Private m_redeem_pts As Integer = 0
    Private m_avail_kd As Double = 0
    ''' <summary>
    ''' A free String, so whatever marker callers use for this flag is not constrained here, and
    ''' unset means an empty string.
    ''' </summary>
    Private m_loaner_phone_returned As String = String.Empty
    Private m_pmt_mode As String = String.Empty
    Private m_src_code As String = String.Empty
    Private m_src_gp_code As String = String.Empty
    Private m_others As String = String.Empty
    Private m_remarks As String = String.Empty
    ''' <summary>
    ''' No initializer, so loc_code and user_code start as Nothing rather than an empty string.
    ''' Calling a String method such as Trim on them before assignment throws
    ''' NullReferenceException, while String.IsNullOrEmpty treats Nothing and empty alike.
    ''' </summary>
    Private m_loc_code As String
    Private m_user_code As String

#End Region

#Region "Public Properties"

    Public Property inv_no() As String
        Get
            Return Me.m_inv_no
        End Get
        Set(ByVal value As String)
            Me.m_inv_no = value
        End Set
    End Property
    Public Property trn_dt() As Date
        Get
            Return Me.m_trn_dt
        End Get
        Set(ByVal value As Date)
            Me.m_trn_dt = value
        End Set
    End Property
    Public Property ord_no() As String
        Get
            Return Me.m_ord_no
        End Get
        Set(ByVal value As String)
            Me.m_ord_no = value
        End Set
    End Property

    Public Property custm_code() As Integer
        Get
            Return Me.m_custm_code
        End Get
        Set(ByVal value As Integer)
            Me.m_custm_code = value
        End Set
    End Property
    Public Property custm_name() As String
        Get
            Return Me.m_custm_name
        End Get
        Set(ByVal value As String)
            Me.m_custm_name = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String, so leading zeros and any separators are preserved exactly as entered.
    ''' </summary>
    Public Property phone1() As String
        Get
            Return Me.m_phone1
        End Get
        Set(ByVal value As String)
            Me.m_phone1 = value
        End Set
    End Property
    Public Property mobile_slno() As String
        Get
            Return Me.m_mobile_slno
        End Get
        Set(ByVal value As String)
            Me.m_mobile_slno = value
        End Set
    End Property
    Public Property model_code() As String
        Get
            Return Me.m_model_code
        End Get
        Set(ByVal value As String)
            Me.m_model_code = value
        End Set
    End Property
    Public Property maintenance_disc() As Double
        Get
            Return Me.m_maintenance_disc
        End Get
        Set(ByVal value As Double)
            Me.m_maintenance_disc = value
        End Set
    End Property
    Public Property wksp_charge() As Double
        Get
            Return Me.m_wksp_charge
        End Get
        Set(ByVal value As Double)
            Me.m_wksp_charge = value
        End Set
    End Property
    Public Property labour_charge() As Double
        Get
            Return Me.m_labour_charge
        End Get
        Set(ByVal value As Double)
            Me.m_labour_charge = value
        End Set
    End Property
    Public Property loaner_phone_cost() As Double
        Get
            Return Me.m_loaner_phone_cost
        End Get
        Set(ByVal value As Double)
            Me.m_loaner_phone_cost = value
        End Set
    End Property
    Public Property spare_charge_total() As Double
        Get
            Return Me.m_spare_charge_total
        End Get
        Set(ByVal value As Double)
            Me.m_spare_charge_total = value
        End Set
    End Property

    Public Property shw_disc() As Double
        Get
            Return Me.m_shw_disc
        End Get
        Set(ByVal value As Double)
            Me.m_shw_disc = value
        End Set
    End Property
    ''' <summary>
    ''' Whatever is assigned is returned; changing a charge or discount afterwards does not update
    ''' it.
    ''' </summary>
    Public Property grand_total() As Double
        Get
            Return Me.m_grand_total
        End Get
        Set(ByVal value As Double)
            Me.m_grand_total = value
        End Set
    End Property

    Public Property redeem_amt() As Decimal
        Get
            Return Me.m_redeem_amt
        End Get
        Set(ByVal value As Decimal)
            Me.m_redeem_amt = value
        End Set
    End Property

    Public Property pmt_amt() As Double
        Get
            Return Me.m_pmt_amt
        End Get
        Set(ByVal value As Double)
            Me.m_pmt_amt = value
        End Set
    End Property
    Public Property cash() As Double
        Get
            Return Me.m_cash
        End Get
        Set(ByVal value As Double)
            Me.m_cash = value
        End Set
    End Property
    Public Property earned_lty_pts() As Integer
        Get
            Return Me.m_earned_lty_pts
        End Get
        Set(ByVal value As Integer)
            Me.m_earned_lty_pts = value
        End Set
    End Property
    Public Property total_lty_pts() As Integer
        Get
            Return Me.m_total_lty_pts
        End Get
        Set(ByVal value As Integer)
            Me.m_total_lty_pts = value
        End Set
    End Property
    Public Property redeem_pts() As Integer
        Get
            Return Me.m_redeem_pts
        End Get
        Set(ByVal value As Integer)
            Me.m_redeem_pts = value
        End Set
    End Property
    Public Property avail_kd() As Double
        Get
            Return Me.m_avail_kd
        End Get
        Set(ByVal value As Double)
            Me.m_avail_kd = value
        End Set
    End Property
    Public Property loaner_phone_returned() As String
        Get
            Return Me.m_loaner_phone_returned
        End Get
        Set(ByVal value As String)
            Me.m_loaner_phone_returned = value
        End Set
    End Property
    Public Property pmt_mode() As String
        Get
            Return Me.m_pmt_mode
        End Get
        Set(ByVal value As String)
            Me.m_pmt_mode = value
        End Set
    End Property
    Public Property src_code() As String
        Get
            Return Me.m_src_code
        End Get
        Set(ByVal value As String)
            Me.m_src_code = value
        End Set
    End Property
    Public Property src_gp_code() As String
        Get
            Return Me.m_src_gp_code
        End Get
        Set(ByVal value As String)
            Me.m_src_gp_code = value
        End Set
    End Property
    Public Property others() As String
        Get
            Return Me.m_others
        End Get
        Set(ByVal value As String)
            Me.m_others = value
        End Set
    End Property
    Public Property remarks() As String
        Get
            Return Me.m_remarks
        End Get
        Set(ByVal value As String)
            Me.m_remarks = value
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing until first set, because its backing field has no initializer, unlike most
    ''' other strings in this document.
    ''' </summary>
    Public Property loc_code() As String
        Get
            Return Me.m_loc_code
        End Get
        Set(ByVal value As String)
            Me.m_loc_code = value
        End Set
    End Property
    Public Property user_code() As String
        Get
            Return Me.m_user_code
        End Get
        Set(ByVal value As String)
            Me.m_user_code = value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Carries one service invoice line: line and invoice numbers, stock code and description, two
''' String flags, an Integer quantity and a Double price. No line total is stored. Multiplying qty
''' by price widens the Integer to Double, so 3 * 1.1 gives 3.3000000000000003 rather than 3.3.
''' </summary>
Public Class clsSerInvoiceDet

#Region "Private variables"
    Private m_line_no As Integer = 0
    ''' <summary>
    ''' The only link from this line to a clsSerInvoiceHdr is an equal inv_no value set by the
    ''' caller.
    ''' </summary>
    Private m_inv_no As String = String.Empty
    Private m_stk_code As String = String.Empty
    Private m_stk_desc As String = String.Empty
    ''' <summary>
    ''' chargeable and show_in_bill are Strings rather than Booleans, so their allowed values and
    ''' comparisons are defined by callers; an unset flag is an empty string.
    ''' </summary>
    Private m_chargeable As String = String.Empty
    Private m_show_in_bill As String = String.Empty
    ''' <summary>
    ''' Starts at 0 and accepts any Integer, including zero or negative quantities.
    ''' </summary>
    Private m_qty As Integer = 0
    Private m_price As Double = 0

#End Region

#Region "Public Properties"

    Public Property line_no() As Integer
        Get
            Return Me.m_line_no
        End Get
        Set(ByVal value As Integer)
            Me.m_line_no = value
        End Set
    End Property

    Public Property inv_no() As String
        Get
            Return Me.m_inv_no
        End Get
        Set(ByVal value As String)
            Me.m_inv_no = value
        End Set
    End Property

    Public Property stk_code() As String
        Get
            Return Me.m_stk_code
        End Get
        Set(ByVal value As String)
            Me.m_stk_code = value
        End Set
    End Property
    Public Property stk_desc() As String
        Get
            Return Me.m_stk_desc
        End Get
        Set(ByVal value As String)
            Me.m_stk_desc = value
        End Set
    End Property


    Public Property chargeable() As String
        Get
            Return Me.m_chargeable
        End Get
        Set(ByVal value As String)
            Me.m_chargeable = value
        End Set
    End Property
    Public Property show_in_bill() As String
        Get
            Return Me.m_show_in_bill
        End Get
        Set(ByVal value As String)
            Me.m_show_in_bill = value
        End Set
    End Property

    Public Property qty() As Integer
        Get
            Return Me.m_qty
        End Get
        Set(ByVal value As Integer)
            Me.m_qty = value
        End Set
    End Property
    ''' <summary>
    ''' Double, unlike the Decimal price on clsInvoiceDetails, so a value copied from there needs
    ''' CDbl and may pick up binary rounding.
    ''' </summary>
    Public Property price() As Double
        Get
            Return Me.m_price
        End Get
        Set(ByVal value As Double)
            Me.m_price = value
        End Set
    End Property


#End Region

End Class
