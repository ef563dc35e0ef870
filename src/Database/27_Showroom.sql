-- Showroom counter (clsShowroom, clsSimplifiedInvHandler, clsGSMHandler): daily sales summaries,
-- offers, expenses, quick (simplified) invoices and GSM bill payments.
-- Dates the pages send as text are day/month/year (style 103) unless said otherwise; the offer
-- dates come through clsCommonFunctions.InvertDateMonth, so month/day/year (us_english default).
-- Sales lines are worth price * qty - disc; returns are worth rev_amt.
-- Quick invoices (SI) and GSM payments (GS) are numbered from tbl_gen_transaction_def: two letters
-- and eight digits.

-- Offer names and who changed an offer last (spr_shw_insert_offer, spr_shw_update_offer)
ALTER TABLE tbl_mst_new_offer_hdr ADD offer_name varchar(100) NULL
GO
ALTER TABLE tbl_mst_new_offer_hdr ADD upd_by varchar(20) NULL
GO
ALTER TABLE tbl_mst_new_offer_hdr ADD upd_dt datetime NULL
GO

-- The lines of an offer: what it applies to and what it gives. line_kind is 'H' for the items an
-- offer asks for (addOffer's …hdr values) and 'D' for what it gives (the det values).
CREATE TABLE tbl_mst_new_offer_det (
    line_no int IDENTITY(1,1) NOT NULL,
    offer_no int NOT NULL,
    line_kind char(1) NOT NULL,
    offer_type varchar(20) NULL,
    stk_code varchar(35) NULL,
    cat_code varchar(500) NULL,
    brand_code varchar(20) NULL,
    model_code varchar(20) NULL,
    value_type varchar(20) NULL,
    value decimal(18,3) NULL,
    from_value varchar(20) NULL,
    to_value varchar(20) NULL,
    qty int NULL,
    CONSTRAINT PK_tbl_mst_new_offer_det PRIMARY KEY (line_no)
)
GO

-- The cash customer's name and phone on a quick invoice (spr_Insert_sales_invoice_simplified),
-- as tbl_ser_invoice_hdr keeps them
ALTER TABLE tbl_sal_invoice_hdr ADD cash_custm_name varchar(100) NULL
GO
ALTER TABLE tbl_sal_invoice_hdr ADD cash_phone varchar(100) NULL
GO

-- Daily sales --------------------------------------------------------------------------------

-- Sales of a location on a day ('yyyy-mm-dd') per stock item, in the categories of the quoted
-- list @catCode ('00','01') (clsShowroom.LoadDailySalesDetailsSummary)
CREATE PROCEDURE spr_ser_daily_sales
    @strLoc varchar(20),
    @strDate varchar(10),
    @catCode varchar(500)
AS
    SET NOCOUNT ON
    SELECT d.cat_code, d.stk_code, s.stk_desc, SUM(d.qty) AS qty,
           SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS total
    FROM tbl_sal_invoice_det d
         INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
         LEFT OUTER JOIN tbl_mst_stock s ON (s.stk_code = d.stk_code)
    WHERE h.loc_code = @strLoc
      AND CONVERT(varchar(10), h.trn_dt, 120) = @strDate
      AND CHARINDEX('''' + d.cat_code + '''', @catCode) > 0
    GROUP BY d.cat_code, d.stk_code, s.stk_desc
    ORDER BY d.cat_code, d.stk_code
GO

-- Net sales (sales less returns) of a location on a day, per category
-- (clsShowroom.LoadDailySalesTotal; @locCoe is the name the caller sends)
CREATE PROCEDURE spr_shw_dailySalesTotalByCatCod
    @dt varchar(20),
    @locCoe varchar(20)
AS
    SET NOCOUNT ON
    SELECT t.cat_code, c.cat_desc, SUM(t.qty) AS qty, SUM(t.total) AS total
    FROM (SELECT d.cat_code, d.qty, d.price * d.qty - ISNULL(d.disc, 0) AS total
          FROM tbl_sal_invoice_det d INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
          WHERE h.loc_code = @locCoe AND DATEDIFF(day, h.trn_dt, CONVERT(datetime, @dt, 103)) = 0
          UNION ALL
          SELECT rd.cat_code, -rd.inv_qty, -rd.rev_amt
          FROM tbl_sal_return_det rd INNER JOIN tbl_sal_return_hdr rh ON (rh.ret_no = rd.ret_no)
          WHERE rh.loc_code = @locCoe AND DATEDIFF(day, rh.trn_dt, CONVERT(datetime, @dt, 103)) = 0) t
         LEFT OUTER JOIN tbl_gen_category c ON (c.cat_code = t.cat_code)
    GROUP BY t.cat_code, c.cat_desc
    ORDER BY t.cat_code
GO

-- Net sales of a location on a day, per category and stock item (clsShowroom.LoadDailySalesDetails)
CREATE PROCEDURE spr_shw_dailySalesDetailsByCatCod
    @dt varchar(20),
    @locCoe varchar(20)
AS
    SET NOCOUNT ON
    SELECT t.cat_code, t.stk_code, s.stk_desc, SUM(t.qty) AS qty, SUM(t.total) AS total
    FROM (SELECT d.cat_code, d.stk_code, d.qty, d.price * d.qty - ISNULL(d.disc, 0) AS total
          FROM tbl_sal_invoice_det d INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
          WHERE h.loc_code = @locCoe AND DATEDIFF(day, h.trn_dt, CONVERT(datetime, @dt, 103)) = 0
          UNION ALL
          SELECT rd.cat_code, rd.stk_code, -rd.inv_qty, -rd.rev_amt
          FROM tbl_sal_return_det rd INNER JOIN tbl_sal_return_hdr rh ON (rh.ret_no = rd.ret_no)
          WHERE rh.loc_code = @locCoe AND DATEDIFF(day, rh.trn_dt, CONVERT(datetime, @dt, 103)) = 0) t
         LEFT OUTER JOIN tbl_mst_stock s ON (s.stk_code = t.stk_code)
    GROUP BY t.cat_code, t.stk_code, s.stk_desc
    ORDER BY t.cat_code, t.stk_code
GO

-- Sales only (no returns) of a location on a day, per category and stock item
-- (clsShowroom.LoadDailySalesOnlyDetails)
CREATE PROCEDURE spr_shw_dailySalesOnlyDetailsByCatCod
    @dt varchar(20),
    @locCoe varchar(20)
AS
    SET NOCOUNT ON
    SELECT d.cat_code, d.stk_code, s.stk_desc, SUM(d.qty) AS qty,
           SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS total
    FROM tbl_sal_invoice_det d
         INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
         LEFT OUTER JOIN tbl_mst_stock s ON (s.stk_code = d.stk_code)
    WHERE h.loc_code = @locCoe AND DATEDIFF(day, h.trn_dt, CONVERT(datetime, @dt, 103)) = 0
    GROUP BY d.cat_code, d.stk_code, s.stk_desc
    ORDER BY d.cat_code, d.stk_code
GO

-- Returns only of a location on a day, per category and stock item
-- (clsShowroom.LoadDailyReturnsOnlyDetails)
CREATE PROCEDURE spr_shw_dailyREturnsOnlyDetailsByCatCod
    @dt varchar(20),
    @locCoe varchar(20)
AS
    SET NOCOUNT ON
    SELECT rd.cat_code, rd.stk_code, s.stk_desc, SUM(rd.inv_qty) AS qty, SUM(rd.rev_amt) AS total
    FROM tbl_sal_return_det rd
         INNER JOIN tbl_sal_return_hdr rh ON (rh.ret_no = rd.ret_no)
         LEFT OUTER JOIN tbl_mst_stock s ON (s.stk_code = rd.stk_code)
    WHERE rh.loc_code = @locCoe AND DATEDIFF(day, rh.trn_dt, CONVERT(datetime, @dt, 103)) = 0
    GROUP BY rd.cat_code, rd.stk_code, s.stk_desc
    ORDER BY rd.cat_code, rd.stk_code
GO

-- The categories (code and description) a location sold or took back on a day
-- (clsShowroom.LoadDailySalesDesc)
CREATE PROCEDURE spr_shw_dailySalesDescByCatCod
    @dt varchar(20),
    @locCoe varchar(20)
AS
    SET NOCOUNT ON
    SELECT c.cat_code, c.cat_desc
    FROM tbl_gen_category c
    WHERE c.cat_code IN (SELECT d.cat_code
                         FROM tbl_sal_invoice_det d INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
                         WHERE h.loc_code = @locCoe AND DATEDIFF(day, h.trn_dt, CONVERT(datetime, @dt, 103)) = 0)
       OR c.cat_code IN (SELECT rd.cat_code
                         FROM tbl_sal_return_det rd INNER JOIN tbl_sal_return_hdr rh ON (rh.ret_no = rd.ret_no)
                         WHERE rh.loc_code = @locCoe AND DATEDIFF(day, rh.trn_dt, CONVERT(datetime, @dt, 103)) = 0)
    ORDER BY c.cat_code
GO

-- Offers -------------------------------------------------------------------------------------

-- A new offer: its header (the next offer number) and the line of what it gives
-- (clsShowroom.addNewOffer; the rows affected go back to the page)
CREATE PROCEDURE spr_shw_insert_offer
    @offer_loc_type varchar(10),
    @offer_name varchar(100),
    @offer_desc varchar(500),
    @offer_start_dt varchar(20),
    @offer_end_dt varchar(20),
    @user_code varchar(20),
    @active varchar(1),
    @det_offer_type varchar(20),
    @det_offer_item varchar(35),
    @det_discount_perc varchar(20),
    @det_qty varchar(20),
    @det_cat_codes varchar(500)
AS
    DECLARE @offer_no int
    BEGIN TRANSACTION
    SELECT @offer_no = ISNULL(MAX(offer_no), 0) + 1 FROM tbl_mst_new_offer_hdr
    INSERT INTO tbl_mst_new_offer_hdr (offer_no, offer_name, offer_desc, loc_type, start_dt, end_dt, active, created_by, created_dt)
    VALUES (@offer_no, @offer_name, @offer_desc, @offer_loc_type, CONVERT(datetime, @offer_start_dt),
            CONVERT(datetime, @offer_end_dt), @active, @user_code, getdate())
    INSERT INTO tbl_mst_new_offer_det (offer_no, line_kind, offer_type, stk_code, cat_code, value_type, value, qty)
    VALUES (@offer_no, 'D', @det_offer_type, NULLIF(@det_offer_item, ''), NULLIF(@det_cat_codes, ''), '%',
            CONVERT(decimal(18,3), NULLIF(@det_discount_perc, '')), CONVERT(int, NULLIF(@det_qty, '')))
    COMMIT TRANSACTION
GO

-- A new offer from the offer builder: the header, the line of the items it asks for (…hdr) and
-- the line of what it gives (clsShowroom.addOffer; the rows affected go back to the page)
CREATE PROCEDURE spr_Insert_tbl_mst_new_offer
    @desc varchar(500),
    @offerType varchar(20),
    @ItemCount varchar(20),
    @IsGift varchar(20),
    @cathdr varchar(500),
    @brandhdr varchar(20),
    @modelhdr varchar(20),
    @stkhdr varchar(35),
    @typehdr varchar(20),
    @valuehdr varchar(20),
    @fromhdr varchar(20),
    @tohdr varchar(20),
    @qtyhdr varchar(20),
    @cat varchar(500),
    @brand varchar(20),
    @model varchar(20),
    @stk varchar(35),
    @type varchar(20),
    @value varchar(20),
    @from varchar(20),
    @to varchar(20),
    @qty varchar(20)
AS
    DECLARE @offer_no int
    BEGIN TRANSACTION
    SELECT @offer_no = ISNULL(MAX(offer_no), 0) + 1 FROM tbl_mst_new_offer_hdr
    INSERT INTO tbl_mst_new_offer_hdr (offer_no, offer_desc, offer_type, item_count, is_gift, start_dt, end_dt, active, created_dt)
    VALUES (@offer_no, @desc, @offerType, CONVERT(int, NULLIF(@ItemCount, '')), @IsGift,
            CONVERT(datetime, NULLIF(@fromhdr, ''), 103), CONVERT(datetime, NULLIF(@tohdr, ''), 103), 'Y', getdate())
    INSERT INTO tbl_mst_new_offer_det (offer_no, line_kind, stk_code, cat_code, brand_code, model_code, value_type, value, qty)
    VALUES (@offer_no, 'H', NULLIF(@stkhdr, ''), NULLIF(@cathdr, ''), NULLIF(@brandhdr, ''), NULLIF(@modelhdr, ''),
            NULLIF(@typehdr, ''), CONVERT(decimal(18,3), NULLIF(@valuehdr, '')), CONVERT(int, NULLIF(@qtyhdr, '')))
    INSERT INTO tbl_mst_new_offer_det (offer_no, line_kind, stk_code, cat_code, brand_code, model_code, value_type, value, from_value, to_value, qty)
    VALUES (@offer_no, 'D', NULLIF(@stk, ''), NULLIF(@cat, ''), NULLIF(@brand, ''), NULLIF(@model, ''),
            NULLIF(@type, ''), CONVERT(decimal(18,3), NULLIF(@value, '')), NULLIF(@from, ''), NULLIF(@to, ''),
            CONVERT(int, NULLIF(@qty, '')))
    COMMIT TRANSACTION
GO

-- Changes an offer's header (clsShowroom.updateOffer; the rows affected go back to the page)
CREATE PROCEDURE spr_shw_update_offer
    @offer_loc_type varchar(10),
    @offer_name varchar(100),
    @offer_desc varchar(500),
    @offer_start_dt varchar(20),
    @offer_end_dt varchar(20),
    @user_code varchar(20),
    @active varchar(1),
    @offer_no int
AS
    UPDATE tbl_mst_new_offer_hdr
    SET loc_type = @offer_loc_type, offer_name = @offer_name, offer_desc = @offer_desc,
        start_dt = CONVERT(datetime, @offer_start_dt), end_dt = CONVERT(datetime, @offer_end_dt),
        active = @active, upd_by = @user_code, upd_dt = getdate()
    WHERE offer_no = @offer_no
GO

-- Offer discounts given from @fromDate (month/day/year) on, per location of the branch
-- @branch_code and offer of the location type @offer_loc_type ('' = all): the invoices and the
-- discount they gave (clsShowroom.hiddenOfferDiscounts)
CREATE PROCEDURE spr_shw_hidden_offer_discs_info
    @fromDate varchar(20),
    @branch_code varchar(20),
    @offer_loc_type varchar(10)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, o.offer_no, o.offer_desc, COUNT(h.inv_no) AS invoices,
           SUM(ISNULL(h.offer_discount, 0)) AS offer_discount
    FROM tbl_sal_invoice_hdr h
         INNER JOIN tbl_mst_new_offer_hdr o ON (o.offer_no = h.offer_no)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE h.trn_dt >= CONVERT(datetime, @fromDate)
      AND (ISNULL(@branch_code, '') = ''
           OR l.province_code IN (SELECT p.province_code FROM tbl_mst_province p WHERE p.branch_code = @branch_code))
      AND (ISNULL(@offer_loc_type, '') = '' OR o.loc_type = @offer_loc_type)
    GROUP BY l.loc_code, l.loc_name, o.offer_no, o.offer_desc
    ORDER BY l.loc_name, o.offer_no
GO

-- Expenses -----------------------------------------------------------------------------------

-- A showroom expense today (clsShowroom.AddNewExpens; its callers count the rows affected)
CREATE PROCEDURE spr_insert_expense
    @loc_code varchar(20),
    @value int,
    @reson varchar(500)
AS
    INSERT INTO tbl_gen_expense (loc_code, expense_value, reason, expense_dt, created_dt)
    VALUES (@loc_code, @value, @reson, getdate(), getdate())
GO

-- An expense on a used phone today, with the technician's status and code
-- (clsShowroom.AddExpenseUsedPhone; its callers count the rows affected)
CREATE PROCEDURE spr_Insert_tbl_gen_expense
    @loc_code varchar(20),
    @value int,
    @reason varchar(500),
    @tech_status varchar(20),
    @tech_code varchar(20)
AS
    INSERT INTO tbl_gen_expense (loc_code, expense_value, reason, tech_status, tech_code, expense_dt, created_dt)
    VALUES (@loc_code, @value, @reason, @tech_status, @tech_code, getdate(), getdate())
GO

-- Quick (simplified) invoices ----------------------------------------------------------------

-- Sells the phone @mobile_slno from the showroom @shw_code to a cash customer: an invoice of one
-- line at the stock's selling price less @discount. The phone leaves the showroom's stock. When
-- the phone is not in the showroom's stock, nothing is written and @error_msg tells why.
-- (clsSimplifiedInvHandler.InsertData: the invoice number is numbered here; InsertDataStamped:
-- the invoice number is given)
CREATE PROCEDURE spr_Insert_sales_invoice_simplified_stamped
    @custm_name varchar(100),
    @custm_phone varchar(100),
    @cash_custm_code int,
    @mobile_slno varchar(30),
    @shw_code varchar(20),
    @discount int,
    @user_code varchar(20),
    @inv_no varchar(10),
    @error_msg varchar(255) OUTPUT
AS
    SET NOCOUNT ON
    DECLARE @stk_code varchar(35)
    DECLARE @model_code varchar(20)
    DECLARE @cat_code varchar(20)
    DECLARE @mobile_type varchar(2)
    DECLARE @price decimal(18,3)
    SET @error_msg = ''
    SELECT @stk_code = w.stk_code, @model_code = w.model_code, @mobile_type = w.mobile_type
    FROM tbl_gen_warranty w
    WHERE w.mobile_slno = @mobile_slno AND w.loc_code = @shw_code AND w.last_sal_inv_no IS NULL
    IF @stk_code IS NULL
    BEGIN
        SET @error_msg = 'Serial ' + ISNULL(@mobile_slno, '') + ' is not in the stock of ' + ISNULL(@shw_code, '')
        RETURN 1
    END
    IF EXISTS (SELECT inv_no FROM tbl_sal_invoice_hdr WHERE inv_no = @inv_no)
    BEGIN
        SET @error_msg = 'Invoice ' + @inv_no + ' already exists'
        RETURN 1
    END
    SELECT @cat_code = cat_code, @price = ISNULL(sel_price, 0) FROM tbl_mst_stock WHERE stk_code = @stk_code
    BEGIN TRANSACTION
    INSERT INTO tbl_sal_invoice_hdr (inv_no, trn_dt, loc_code, custm_code, cash_custm_name, cash_phone, user_code,
                                     total_price, shw_disc, total_disc, total_final_price, pmt_amt, cash, created_by, created_dt)
    VALUES (@inv_no, getdate(), @shw_code, @cash_custm_code, @custm_name, @custm_phone, @user_code,
            @price, @discount, @discount, @price - @discount, @price - @discount, @price - @discount, @user_code, getdate())
    INSERT INTO tbl_sal_invoice_det (inv_no, stk_code, qty, price, disc, final_price, offer_save, model_code, cat_code, mobile_slno)
    VALUES (@inv_no, @stk_code, 1, @price, @discount, @price - @discount, 0, @model_code, @cat_code, @mobile_slno)
    UPDATE tbl_gen_warranty SET last_sal_inv_no = @inv_no, upd_by = @user_code, upd_dt = getdate()
    WHERE mobile_slno = @mobile_slno
    UPDATE tbl_gen_stock_on_hand SET qty = qty - 1, upd_by = @user_code, upd_dt = getdate()
    WHERE loc_code = @shw_code AND stk_code = @stk_code AND mobile_type = @mobile_type
    COMMIT TRANSACTION
    RETURN 0
GO

CREATE PROCEDURE spr_Insert_sales_invoice_simplified
    @custm_name varchar(100),
    @custm_phone varchar(100),
    @cash_custm_code int,
    @mobile_slno varchar(30),
    @shw_code varchar(20),
    @discount int,
    @user_code varchar(20),
    @inv_no varchar(10) OUTPUT,
    @error_msg varchar(255) OUTPUT
AS
    SET NOCOUNT ON
    DECLARE @next int
    DECLARE @result int
    SET @inv_no = NULL
    IF NOT EXISTS (SELECT mobile_slno FROM tbl_gen_warranty
                   WHERE mobile_slno = @mobile_slno AND loc_code = @shw_code AND last_sal_inv_no IS NULL)
    BEGIN
        SET @error_msg = 'Serial ' + ISNULL(@mobile_slno, '') + ' is not in the stock of ' + ISNULL(@shw_code, '')
        RETURN 1
    END
    UPDATE tbl_gen_transaction_def SET next_no = next_no + 1 WHERE trn_type = 'SI'
    IF @@ROWCOUNT = 0
        INSERT INTO tbl_gen_transaction_def (trn_type, next_no) VALUES ('SI', 1)
    SELECT @next = next_no FROM tbl_gen_transaction_def WHERE trn_type = 'SI'
    SET @inv_no = 'SI' + RIGHT('00000000' + CONVERT(varchar(8), @next), 8)
    EXEC @result = spr_Insert_sales_invoice_simplified_stamped @custm_name, @custm_phone, @cash_custm_code,
        @mobile_slno, @shw_code, @discount, @user_code, @inv_no, @error_msg OUTPUT
    RETURN @result
GO

-- GSM bill payments --------------------------------------------------------------------------

-- Saves a bill payment: the header (numbered in the series of @transaction_type, 'GS' when
-- none) and one line per bill of @details, bills separated by ';' and each
-- bill_no,mobile_no,bill_amt,paid_amt. A real customer (not @cash_custm_code) keeps the loyalty
-- points left after it. Returns 0, or -1 with nothing written when @details holds no bill.
-- (clsGSMHandler.InsertData)
CREATE PROCEDURE spr_Insert_gsm_services
    @custm_code int,
    @total_bill_amt decimal(18,3),
    @total_paid_amt decimal(18,3),
    @pmt_amt decimal(18,3),
    @redeem decimal(18,3),
    @cash decimal(18,3),
    @earned_lty_pts int,
    @total_lty_pts int,
    @redeem_pts int,
    @avail_kd decimal(18,3),
    @pmt_mode varchar(20),
    @src_code varchar(20),
    @src_gp_code varchar(20),
    @others varchar(20),
    @remarks varchar(500),
    @loc_code varchar(20),
    @user_code varchar(20),
    @details varchar(max),
    @transaction_type varchar(20),
    @cash_custm_code int,
    @gsm_no varchar(10) OUTPUT
AS
    DECLARE @series varchar(2)
    DECLARE @next int
    DECLARE @rest varchar(max)
    DECLARE @bill varchar(500)
    DECLARE @pos int
    DECLARE @line_no int
    DECLARE @bill_no varchar(30)
    DECLARE @mobile_no varchar(100)
    DECLARE @bill_amt varchar(30)
    SET @gsm_no = NULL
    IF LTRIM(RTRIM(REPLACE(ISNULL(@details, ''), ';', ''))) = ''
        RETURN -1
    SET @series = LEFT(ISNULL(NULLIF(@transaction_type, ''), 'GS'), 2)
    BEGIN TRANSACTION
    UPDATE tbl_gen_transaction_def SET next_no = next_no + 1 WHERE trn_type = @series
    IF @@ROWCOUNT = 0
        INSERT INTO tbl_gen_transaction_def (trn_type, next_no) VALUES (@series, 1)
    SELECT @next = next_no FROM tbl_gen_transaction_def WHERE trn_type = @series
    SET @gsm_no = @series + RIGHT('00000000' + CONVERT(varchar(8), @next), 8)
    INSERT INTO tbl_sal_gsm_hdr (gsm_no, trn_dt, custm_code, total_bill_amt, total_paid_amt, pmt_amt, redeem, cash,
                                 earned_lty_pts, total_lty_pts, redeem_pts, avail_kd, pmt_mode, src_code, src_gp_code,
                                 others, remarks, loc_code, user_code)
    VALUES (@gsm_no, getdate(), @custm_code, @total_bill_amt, @total_paid_amt, @pmt_amt, @redeem, @cash,
            @earned_lty_pts, @total_lty_pts, @redeem_pts, @avail_kd, @pmt_mode, @src_code, @src_gp_code,
            @others, @remarks, @loc_code, @user_code)
    SET @rest = @details + ';'
    SET @line_no = 0
    WHILE CHARINDEX(';', @rest) > 0
    BEGIN
        SET @pos = CHARINDEX(';', @rest)
        SET @bill = LTRIM(RTRIM(LEFT(@rest, @pos - 1))) + ',,,'
        SET @rest = SUBSTRING(@rest, @pos + 1, LEN(@rest))
        IF @bill <> ',,,'
        BEGIN
            SET @line_no = @line_no + 1
            SET @pos = CHARINDEX(',', @bill)
            SET @bill_no = LTRIM(RTRIM(LEFT(@bill, @pos - 1)))
            SET @bill = SUBSTRING(@bill, @pos + 1, LEN(@bill))
            SET @pos = CHARINDEX(',', @bill)
            SET @mobile_no = LTRIM(RTRIM(LEFT(@bill, @pos - 1)))
            SET @bill = SUBSTRING(@bill, @pos + 1, LEN(@bill))
            SET @pos = CHARINDEX(',', @bill)
            SET @bill_amt = LTRIM(RTRIM(LEFT(@bill, @pos - 1)))
            SET @bill = SUBSTRING(@bill, @pos + 1, LEN(@bill))
            SET @pos = CHARINDEX(',', @bill)
            INSERT INTO tbl_sal_gsm_det (gsm_no, line_no, bill_no, mobile_no, bill_amt, paid_amt)
            VALUES (@gsm_no, @line_no, @bill_no, @mobile_no, CONVERT(decimal(18,3), NULLIF(@bill_amt, '')),
                    CONVERT(decimal(18,3), NULLIF(LTRIM(RTRIM(LEFT(@bill, @pos - 1))), '')))
        END
    END
    IF @custm_code <> @cash_custm_code
        UPDATE tbl_mst_customer SET lty_point_acrd = @total_lty_pts, last_pur_dt = getdate(), upd_by = @user_code, upd_dt = getdate()
        WHERE custm_code = @custm_code
    COMMIT TRANSACTION
    RETURN 0
GO
