Imports System
Imports Microsoft.VisualBasic

''' <summary>
''' Plain holder for one invoice header, with no validation; each setter stores the value exactly as
''' given. String fields start empty rather than Nothing, except the offer number.
''' </summary>
Public Class clsInvoiceHeader

#Region " private members "

    ''' <summary>
    ''' The setter stores any text for inv_no, including "" or Nothing; once Nothing is assigned,
    ''' the getter returns Nothing rather than the empty default.
    ''' </summary>
    private m_inv_no as string = string.empty
    ''' <summary>
    ''' There is no initializer, so this holds Date.MinValue until it is set.
    ''' </summary>
    private m_trn_dt as datetime
    ''' <summary>
    ''' Zero is both the starting value and a value a caller may set, so a custm_code of 0 does not
    ''' show whether custm_code was ever assigned.
    ''' </summary>
    private m_custm_code as integer = 0
    ''' <summary>
    ''' disc_type holds any Integer; nothing in the class checks it against total_disc, shw_disc or
    ''' offer_discount.
    ''' </summary>
    private m_disc_type as integer = 0
    ''' <summary>
    ''' 0.0 is a Double literal, converted here to a Decimal zero.
    ''' </summary>
    private m_total_price as decimal = 0.0
    ''' <summary>
    ''' Each Decimal total is stored on its own and none is derived from another, so keeping them
    ''' consistent is up to the caller.
    ''' </summary>
    private m_total_disc as decimal = 0.0
    ''' <summary>
    ''' For example, setting total_price to 100 and total_disc to 10 leaves total_final_price at 0
    ''' until the caller also assigns it, say to 90.
    ''' </summary>
    private m_total_final_price as decimal = 0.0
    private m_shw_disc as decimal = 0.0
    private m_redeem as decimal = 0.0
    ''' <summary>
    ''' pmt_amt and cash are separate values; assigning one leaves the other as it was, and neither
    ''' is compared with total_final_price.
    ''' </summary>
    private m_pmt_amt as decimal = 0.0
    private m_cash as decimal = 0.0
    ''' <summary>
    ''' The point fields accept any Integer, negatives included, and none is updated when another
    ''' changes; setting earned_lty_pts to 5 leaves total_lty_pts at its previous value.
    ''' </summary>
    private m_earned_lty_pts as integer = 0
    private m_total_lty_pts as integer = 0
    private m_avail_kd as integer = 0
    private m_redeem_pts as integer = 0
    ''' <summary>
    ''' This line compiles only with Option Strict Off: the integer 0 becomes the text "0". The
    ''' field is text even though its property is Decimal.
    ''' </summary>
    private m_offer_discount as string = 0
    ''' <summary>
    ''' There is no initializer, so this is Nothing until set. Reading offer_no before that returns
    ''' 0, because VB converts a Nothing string to 0.
    ''' </summary>
    private m_offer_no as string
    private m_pmt_mode as string = string.empty
    private m_pmt_mode_desc as string = string.empty
    private m_src_code as string = string.empty
    private m_src_gp_code as string = string.empty
    private m_others as string = string.empty
    private m_remarks as string = string.empty
    private m_loc_code as string = string.empty
    private m_user_code as string = string.empty
    private m_loc_name as string = string.empty
    private m_user_name as string = string.empty
    private m_src_code_desc as string = string.empty
    private m_src_gp_code_desc as string = string.empty
	private m_bargain as string = string.empty
	private m_coupon_no as string = string.empty 
#End Region


    public property inv_no() as string
        get
            return m_inv_no
        end get

        set(Byval value as string)
            m_inv_no = value
        end set
    end property

	public property bargain() as string
		get
			' bargain and Coupon_no return the text exactly as it was set, with no trimming or
			' format check.
			return m_bargain
		end get

		set(Byval value as string)
			m_bargain = value
		end set
	end property

	public property Coupon_no() as string
		get
			return m_coupon_no
		end get

		set(Byval value as string)
			m_coupon_no = value
		end set
	end property

    public property trn_dt() as datetime
        get
            ' The getter returns the field unchanged, so callers cannot tell an unset trn_dt from
            ' one set explicitly to Date.MinValue.
            return m_trn_dt
        end get

        set(Byval value as datetime)
            ' Any DateTime is accepted, including one with a time part, and its Kind stays as the
            ' caller supplied it.
            m_trn_dt = value
        end set
    end property

    public property custm_code() as integer
        get
            return m_custm_code
        end get

        set(Byval value as integer)
            m_custm_code = value
        end set
    end property

    public property disc_type() as integer
        get
            return m_disc_type
        end get

        set(Byval value as integer)
            m_disc_type = value
        end set
    end property

    public property total_price() as decimal
        get
            return m_total_price
        end get

        set(Byval value as decimal)
            m_total_price = value
        end set
    end property

    public property total_disc() as decimal
        get
            return m_total_disc
        end get

        set(Byval value as decimal)
            m_total_disc = value
        end set
    end property

    public property total_final_price() as decimal
        get
            return m_total_final_price
        end get

        set(Byval value as decimal)
            m_total_final_price = value
        end set
    end property

    public property shw_disc() as decimal
        get
            return m_shw_disc
        end get

        set(Byval value as decimal)
            m_shw_disc = value
        end set
    end property

    public property redeem() as decimal
        get
            return m_redeem
        end get

        set(Byval value as decimal)
            m_redeem = value
        end set
    end property

    public property pmt_amt() as decimal
        get
            return m_pmt_amt
        end get

        set(Byval value as decimal)
            m_pmt_amt = value
        end set
    end property

    ''' <summary>
    ''' The getter parses the stored text into a Decimal, and the setter formats the Decimal as text
    ''' in the current culture. For example, setting 12.5 stores "12.5" and reads back as 12.5.
    ''' </summary>
    public property offer_discount() as decimal
        get
            ' The text-to-Decimal conversion runs on every read. The setter formats under the
            ' culture current at write time, and this line parses under the culture current at
            ' read time, so the same number comes back only when both cultures agree.
            return m_offer_discount
        end get

        set(Byval value as decimal)
            ' The field ends up holding a string, not a number. The text follows the Decimal's
            ' scale, so 12.50 is stored as "12.50" and reads back as 12.50.
            m_offer_discount = value
        end set
    end property

	''' <summary>
	''' Backed by a String field, so it uses the same text round trip as offer_discount.
	''' </summary>
	public property offer_no() as decimal
        get
            return m_offer_no
        end get

        set(Byval value as decimal)
            ' After the first assignment the field is no longer Nothing, because no member of the
            ' class clears it; setting 3 stores "3", which reads back as 3.
            m_offer_no = value
        end set
	end property

    public property cash() as decimal
        get
            return m_cash
        end get

        set(Byval value as decimal)
            m_cash = value
        end set
    end property

    public property earned_lty_pts() as integer
        get
            return m_earned_lty_pts
        end get

        set(Byval value as integer)
            m_earned_lty_pts = value
        end set
    end property

    public property total_lty_pts() as integer
        get
            return m_total_lty_pts
        end get

        set(Byval value as integer)
            m_total_lty_pts = value
        end set
    end property

    public property avail_kd() as integer
        get
            return m_avail_kd
        end get

        set(Byval value as integer)
            m_avail_kd = value
        end set
    end property

    public property redeem_pts() as integer
        get
            return m_redeem_pts
        end get

        set(Byval value as integer)
            m_redeem_pts = value
        end set
    end property

    ''' <summary>
    ''' pmt_mode and pmt_mode_desc are independent; setting the code does not look up or change the
    ''' description. The same holds for src_code and src_gp_code and their _desc properties.
    ''' </summary>
    public property pmt_mode() as string
        get
            return m_pmt_mode
        end get

        set(Byval value as string)
            m_pmt_mode = value
        end set
    end property

    public property pmt_mode_desc() as string
        get
            return m_pmt_mode_desc
        end get

        set(Byval value as string)
            m_pmt_mode_desc = value
        end set
    end property

    public property src_code() as string
        get
            return m_src_code
        end get

        set(Byval value as string)
            m_src_code = value
        end set
    end property

    public property src_gp_code() as string
        get
            return m_src_gp_code
        end get

        set(Byval value as string)
            m_src_gp_code = value
        end set
    end property

    public property others() as string
        get
            return m_others
        end get

        set(Byval value as string)
            m_others = value
        end set
    end property

    public property remarks() as string
        get
            return m_remarks
        end get

        set(Byval value as string)
            m_remarks = value
        end set
    end property

    ''' <summary>
    ''' loc_code is not linked to loc_name, nor user_code to user_name; each pair must be set
    ''' together by the caller if both are needed.
    ''' </summary>
    public property loc_code() as string
        get
            return m_loc_code
        end get

        set(Byval value as string)
            m_loc_code = value
        end set
    end property

    public property user_code() as string
        get
            return m_user_code
        end get

        set(Byval value as string)
            m_user_code = value
        end set
    end property

    public property loc_name() as string
        get
            return m_loc_name
        end get

        set(Byval value as string)
            m_loc_name = value
        end set
    end property

    public property user_name() as string
        get
            return m_user_name
        end get

        set(Byval value as string)
            m_user_name = value
        end set
    end property
    public property src_code_desc() as string
        get
            return m_src_code_desc
        end get

        set(Byval value as string)
            m_src_code_desc = value
        end set
    end property

    public property src_gp_code_desc() as string
        get
            return m_src_gp_code_desc
        end get

        set(Byval value as string)
            m_src_gp_code_desc = value
        end set
    end property

End Class
