-- Showroom reports (1) (clsShowroomReportHandler): cash book, offers, savings, stock on hand,
-- unsold serials, serial movement, sales, commission, distribution study, sales-rep evaluation
-- and auto requisition.

-- The items of a list such as '01','02' or 01,02 (quotes dropped, blanks trimmed), in list order.
-- The report procedures take their category, location and stock code lists in this form.
CREATE FUNCTION dbo.udf_split_list (@list varchar(8000))
RETURNS @items TABLE (pos int, item varchar(100))
AS
BEGIN
    DECLARE @pos int, @next int
    SET @list = REPLACE(ISNULL(@list, ''), '''', '')
    SET @pos = 1
    WHILE LEN(@list) > 0
    BEGIN
        SET @next = CHARINDEX(',', @list)
        IF @next = 0 SET @next = LEN(@list) + 1
        INSERT INTO @items (pos, item) VALUES (@pos, LTRIM(RTRIM(SUBSTRING(@list, 1, @next - 1))))
        SET @pos = @pos + 1
        SET @list = SUBSTRING(@list, @next + 1, 8000)
    END
    RETURN
END
GO

-- What each location should be sent to bring every stock code up to its stock level
-- (the auto requisition proposals).
CREATE VIEW dbo.view_shw_auto_requisite AS
SELECT l.loc_code, l.loc_name, l.loc_type, l.loc_type2, l.warehouse_code, s.stk_code, s.stk_desc, s.cat_code,
       lv.[level],
       ISNULL((SELECT SUM(h.qty) FROM tbl_gen_stock_on_hand h WHERE h.loc_code = l.loc_code AND h.stk_code = s.stk_code), 0) AS qty_on_hand,
       lv.[level] - ISNULL((SELECT SUM(h.qty) FROM tbl_gen_stock_on_hand h WHERE h.loc_code = l.loc_code AND h.stk_code = s.stk_code), 0) AS req_qty
FROM tbl_mst_location l, tbl_mst_stk_level lv, tbl_mst_stock s
WHERE s.stk_code = lv.stk_code
  AND l.active = 'Y'
  AND s.active = 'Y'
  AND lv.[level] > ISNULL((SELECT SUM(h.qty) FROM tbl_gen_stock_on_hand h WHERE h.loc_code = l.loc_code AND h.stk_code = s.stk_code), 0)
GO

-- Cash book -----------------------------------------------------------------------------------

-- The day's takings of a showroom from @strDateFrom to @strDateTo (yyyy-MM-dd, whole days):
-- sales, returns, GSM payments and service invoices per day, and what they net to
-- (clsShowroomReportHandler.listDailyMTC)
CREATE PROCEDURE spr_shw_daily_MTC
    @strDateFrom varchar(20),
    @strDateTo varchar(20),
    @strLocation varchar(20)
AS
    SET NOCOUNT ON
    SELECT v.trn_date, SUM(v.sales) AS sales, SUM(v.returns) AS returns, SUM(v.gsm) AS gsm,
           SUM(v.service) AS service, SUM(v.sales - v.returns + v.gsm + v.service) AS net
    FROM (SELECT CONVERT(varchar(10), trn_dt, 120) AS trn_date, ISNULL(total_final_price, 0) AS sales,
                 0 AS returns, 0 AS gsm, 0 AS service, loc_code, trn_dt
          FROM tbl_sal_invoice_hdr
          UNION ALL
          SELECT CONVERT(varchar(10), trn_dt, 120), 0, ISNULL(total_rev_amt, 0), 0, 0, loc_code, trn_dt
          FROM tbl_sal_return_hdr
          UNION ALL
          SELECT CONVERT(varchar(10), trn_dt, 120), 0, 0, ISNULL(total_paid_amt, 0), 0, loc_code, trn_dt
          FROM tbl_sal_gsm_hdr
          UNION ALL
          SELECT CONVERT(varchar(10), trn_dt, 120), 0, 0, 0, ISNULL(pmt_amt, 0) + ISNULL(cash, 0), loc_code, trn_dt
          FROM tbl_ser_invoice_hdr) v
    WHERE v.loc_code = @strLocation
      AND v.trn_dt >= CONVERT(datetime, @strDateFrom, 120)
      AND v.trn_dt < DATEADD(day, 1, CONVERT(datetime, @strDateTo, 120))
    GROUP BY v.trn_date
    ORDER BY v.trn_date
GO

-- The documents of a showroom from @strDateFrom to @strDateTo (yyyy-MM-dd, whole days), one row
-- each, with the row type ListInvoiceDetail opens them by: I sales invoice, R return, G GSM
-- payment, SER service invoice (clsShowroomReportHandler.listDailyJournalReport)
CREATE PROCEDURE spr_shw_daily_joural_rpt
    @strDateFrom varchar(20),
    @strDateTo varchar(20),
    @strLocation varchar(20)
AS
    SET NOCOUNT ON
    SELECT v.trn_dt, v.doc_no, v.custm_code, v.user_code, v.amount, v.RowType
    FROM (SELECT trn_dt, inv_no AS doc_no, custm_code, user_code, total_final_price AS amount, 'I' AS RowType, loc_code
          FROM tbl_sal_invoice_hdr
          UNION ALL
          SELECT trn_dt, ret_no, custm_code, user_code, total_rev_amt, 'R', loc_code
          FROM tbl_sal_return_hdr
          UNION ALL
          SELECT trn_dt, gsm_no, custm_code, user_code, total_paid_amt, 'G', loc_code
          FROM tbl_sal_gsm_hdr
          UNION ALL
          SELECT trn_dt, inv_no, custm_code, user_code, ISNULL(pmt_amt, 0) + ISNULL(cash, 0), 'SER', loc_code
          FROM tbl_ser_invoice_hdr) v
    WHERE v.loc_code = @strLocation
      AND v.trn_dt >= CONVERT(datetime, @strDateFrom, 120)
      AND v.trn_dt < DATEADD(day, 1, CONVERT(datetime, @strDateTo, 120))
    ORDER BY v.trn_dt, v.RowType, v.doc_no
GO

-- Offers --------------------------------------------------------------------------------------

-- The offers open today that an item asks for: the item is a serial number or a stock code,
-- sold @inputQty times at @inputPrice each. An offer applies when one of its 'H' lines names the
-- item's stock code, model, brand or category and asks for no more than @inputQty; its 'D' line
-- gives a percentage ('%') of the price or an amount off (clsShowroomReportHandler.getOffers)
CREATE PROCEDURE GetOffers
    @inputSlno varchar(35),
    @inputQty varchar(20),
    @inputPrice varchar(20)
AS
    SET NOCOUNT ON
    DECLARE @stk_code varchar(35), @qty int, @price decimal(18,3)
    SELECT @stk_code = stk_code FROM tbl_gen_warranty WHERE mobile_slno = @inputSlno
    IF @stk_code IS NULL SET @stk_code = @inputSlno
    SET @qty = CONVERT(int, @inputQty)
    SET @price = CONVERT(decimal(18,3), @inputPrice)
    SELECT o.offer_no, o.offer_desc, @stk_code AS stk_code, @qty AS qty, @price AS price,
           CONVERT(decimal(18,3), CASE d.value_type WHEN '%' THEN @price * @qty * d.value / 100 ELSE ISNULL(d.value, 0) END) AS discount,
           CONVERT(decimal(18,3), @price * @qty - CASE d.value_type WHEN '%' THEN @price * @qty * d.value / 100 ELSE ISNULL(d.value, 0) END) AS net_price
    FROM tbl_mst_new_offer_hdr o
         INNER JOIN tbl_mst_new_offer_det d ON (d.offer_no = o.offer_no AND d.line_kind = 'D')
    WHERE o.active = 'Y'
      AND getdate() >= ISNULL(o.start_dt, getdate())
      AND getdate() < DATEADD(day, 1, ISNULL(o.end_dt, getdate()))
      AND EXISTS (SELECT * FROM tbl_mst_new_offer_det h
                  INNER JOIN tbl_mst_stock s ON (s.stk_code = @stk_code)
                  LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
                  WHERE h.offer_no = o.offer_no AND h.line_kind = 'H'
                    AND (h.stk_code = s.stk_code OR h.model_code = s.model_code OR h.brand_code = m.brand_code
                         OR CHARINDEX(s.cat_code, h.cat_code) > 0)
                    AND ISNULL(h.qty, 1) <= @qty)
    ORDER BY o.offer_no
GO

-- The price of an item under the offer @offerNo, as GetOffers gives it; no row when the offer
-- does not apply to the item (clsShowroomReportHandler.applayOffers)
CREATE PROCEDURE ApplayOffers
    @inputSlno varchar(35),
    @inputQty varchar(20),
    @inputPrice varchar(20),
    @offerNo varchar(20)
AS
    SET NOCOUNT ON
    DECLARE @offers TABLE (offer_no int, offer_desc varchar(500), stk_code varchar(35), qty int, price decimal(18,3),
                           discount decimal(18,3), net_price decimal(18,3))
    INSERT INTO @offers EXEC GetOffers @inputSlno, @inputQty, @inputPrice
    SELECT offer_no, offer_desc, stk_code, qty, price, discount, net_price
    FROM @offers
    WHERE offer_no = CONVERT(int, @offerNo)
GO

-- The offer discounts a basket earns at a location: @stock_codes and @Qtys are lists in step
-- ('A','B' and 1,2). Each open offer of the location's type (loc_type2) whose 'H' line a basket
-- item meets gives its 'D' value on that item, at the item's selling price
-- (clsShowroomReportHandler.offerDiscount)
CREATE PROCEDURE spr_shw_offer_discount
    @stock_codes varchar(8000),
    @Qtys varchar(8000),
    @loc_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT o.offer_no, o.offer_desc, s.stk_code, CONVERT(int, q.item) AS qty,
           CONVERT(decimal(18,3), CASE d.value_type WHEN '%' THEN s.sel_price * CONVERT(int, q.item) * d.value / 100 ELSE ISNULL(d.value, 0) END) AS offer_discount
    FROM dbo.udf_split_list(@stock_codes) c
         INNER JOIN dbo.udf_split_list(@Qtys) q ON (q.pos = c.pos)
         INNER JOIN tbl_mst_stock s ON (s.stk_code = c.item)
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
         INNER JOIN tbl_mst_new_offer_det h ON (h.line_kind = 'H'
                    AND (h.stk_code = s.stk_code OR h.model_code = s.model_code OR h.brand_code = m.brand_code
                         OR CHARINDEX(s.cat_code, h.cat_code) > 0))
         INNER JOIN tbl_mst_new_offer_hdr o ON (o.offer_no = h.offer_no)
         INNER JOIN tbl_mst_new_offer_det d ON (d.offer_no = o.offer_no AND d.line_kind = 'D')
         INNER JOIN tbl_mst_location l ON (l.loc_code = @loc_code)
    WHERE o.active = 'Y'
      AND ISNULL(o.loc_type, l.loc_type2) = l.loc_type2
      AND getdate() >= ISNULL(o.start_dt, getdate())
      AND getdate() < DATEADD(day, 1, ISNULL(o.end_dt, getdate()))
      AND ISNULL(h.qty, 1) <= CONVERT(int, q.item)
    ORDER BY o.offer_no, c.pos
GO

-- The offers of the location type @offer_loc_type ('' all) whose active flag is @active ('' all),
-- with the invoices that used each (clsShowroomReportHandler.offerActive)
CREATE PROCEDURE spr_shw_active_offer_rpt
    @offer_loc_type varchar(10),
    @active varchar(1)
AS
    SET NOCOUNT ON
    SELECT o.offer_no, o.offer_desc, o.loc_type, o.offer_type, o.start_dt, o.end_dt, o.active,
           (SELECT COUNT(*) FROM tbl_sal_invoice_hdr i WHERE i.offer_no = o.offer_no) AS offer_usage
    FROM tbl_mst_new_offer_hdr o
    WHERE (ISNULL(@offer_loc_type, '') = '' OR o.loc_type = @offer_loc_type)
      AND (ISNULL(@active, '') = '' OR o.active = @active)
    ORDER BY o.offer_no DESC
GO

-- Savings -------------------------------------------------------------------------------------

-- What a basket saves the customer: the items' savings added up, an item counted each time the
-- list @stock_codes names it (clsShowroomReportHandler.saving)
CREATE PROCEDURE spr_shw_saving_value
    @stock_codes varchar(8000)
AS
    SET NOCOUNT ON
    SELECT ISNULL(SUM(ISNULL(s.saving, 0)), 0) AS saving
    FROM dbo.udf_split_list(@stock_codes) c
         INNER JOIN tbl_mst_stock s ON (s.stk_code = c.item)
GO

-- The savings the locations of the branch @branch_code ('' all) gave from @dateFrom to @dateTo
-- (mm/dd/yyyy, whole days): the items sold times their saving, per location
-- (clsShowroomReportHandler.savingReport)
CREATE PROCEDURE spr_shw_saving_rep
    @dateFrom varchar(20),
    @dateTo varchar(20),
    @branch_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, COUNT(DISTINCT h.inv_no) AS invoices, SUM(ISNULL(d.qty, 0)) AS qty,
           SUM(ISNULL(d.qty, 0) * ISNULL(s.saving, 0)) AS saving
    FROM tbl_sal_invoice_hdr h
         INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
         INNER JOIN tbl_mst_stock s ON (s.stk_code = d.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE ISNULL(s.saving, 0) <> 0
      AND h.trn_dt >= CONVERT(datetime, @dateFrom, 101)
      AND h.trn_dt < DATEADD(day, 1, CONVERT(datetime, @dateTo, 101))
      AND (ISNULL(@branch_code, '') = ''
           OR l.province_code IN (SELECT p.province_code FROM tbl_mst_province p WHERE p.branch_code = @branch_code))
    GROUP BY l.loc_code, l.loc_name
    ORDER BY l.loc_name
GO

-- The same savings per location and sales user (clsShowroomReportHandler.savingSalesReport)
CREATE PROCEDURE spr_shw_saving_bySales_rep
    @dateFrom varchar(20),
    @dateTo varchar(20),
    @branch_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, h.user_code, u.user_name, SUM(ISNULL(d.qty, 0)) AS qty,
           SUM(ISNULL(d.qty, 0) * ISNULL(s.saving, 0)) AS saving
    FROM tbl_sal_invoice_hdr h
         INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
         INNER JOIN tbl_mst_stock s ON (s.stk_code = d.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = h.user_code)
    WHERE ISNULL(s.saving, 0) <> 0
      AND h.trn_dt >= CONVERT(datetime, @dateFrom, 101)
      AND h.trn_dt < DATEADD(day, 1, CONVERT(datetime, @dateTo, 101))
      AND (ISNULL(@branch_code, '') = ''
           OR l.province_code IN (SELECT p.province_code FROM tbl_mst_province p WHERE p.branch_code = @branch_code))
    GROUP BY l.loc_code, l.loc_name, h.user_code, u.user_name
    ORDER BY l.loc_name, u.user_name
GO

-- Showroom stock ------------------------------------------------------------------------------
-- In these reports an empty filter takes all; @catCode is one category or a list such as
-- '01','02'; a user with locations in tbl_umt_location sees only those.

-- Stock on hand per product over the showrooms chosen (clsShowroomReportHandler.listShwProdWiseReport)
CREATE PROCEDURE spr_shw_prod_wise_rpt
    @strStockCode varchar(35),
    @strModelCode varchar(20),
    @strShwLocCode varchar(20),
    @strLocation varchar(20)
AS
    SET NOCOUNT ON
    SELECT s.stk_code, s.stk_desc, s.model_code, SUM(h.qty) AS qty
    FROM tbl_gen_stock_on_hand h
         INNER JOIN tbl_mst_stock s ON (s.stk_code = h.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE l.loc_type = 'S'
      AND (ISNULL(@strStockCode, '') = '' OR s.stk_code = @strStockCode)
      AND (ISNULL(@strModelCode, '') = '' OR s.model_code = @strModelCode)
      AND (ISNULL(@strShwLocCode, '') = '' OR h.loc_code = @strShwLocCode)
      AND (ISNULL(@strLocation, '') = '' OR h.loc_code = @strLocation)
    GROUP BY s.stk_code, s.stk_desc, s.model_code
    ORDER BY s.stk_code
GO

-- The stock available (quantity above 0) at the showrooms (clsShowroomReportHandler.listShwStockOnHand)
CREATE PROCEDURE spr_shw_stock_on_hand_rpt
    @strStockCode varchar(35),
    @strModelCode varchar(20),
    @strShwLocCode varchar(20),
    @strLocation varchar(20),
    @catCode varchar(1000),
    @usercode varchar(20),
    @strBrand varchar(20)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, s.stk_code, s.stk_desc, s.model_code, m.brand_code, s.cat_code, h.mobile_type, h.qty
    FROM tbl_gen_stock_on_hand h
         INNER JOIN tbl_mst_stock s ON (s.stk_code = h.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
    WHERE l.loc_type = 'S'
      AND h.qty > 0
      AND (ISNULL(@strStockCode, '') = '' OR s.stk_code = @strStockCode)
      AND (ISNULL(@strModelCode, '') = '' OR s.model_code = @strModelCode)
      AND (ISNULL(@strShwLocCode, '') = '' OR h.loc_code = @strShwLocCode)
      AND (ISNULL(@strLocation, '') = '' OR h.loc_code = @strLocation)
      AND (ISNULL(@strBrand, '') = '' OR m.brand_code = @strBrand)
      AND (ISNULL(@catCode, '') = '' OR s.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
      AND (NOT EXISTS (SELECT * FROM tbl_umt_location u WHERE u.user_code = @usercode)
           OR h.loc_code IN (SELECT u.loc_code FROM tbl_umt_location u WHERE u.user_code = @usercode))
    ORDER BY l.loc_name, s.stk_code
GO

-- The same, of one stock type (@strOption, the mobile_type; '' all), with the rows at 0 too
-- unless @nonZero is 1 (clsShowroomReportHandler.listShwStockOnHandWithoutService)
CREATE PROCEDURE spr_shw_stock_on_hand_rpt_without_service_option
    @strStockCode varchar(35),
    @strModelCode varchar(20),
    @strShwLocCode varchar(20),
    @strLocation varchar(20),
    @catCode varchar(1000),
    @usercode varchar(20),
    @strBrand varchar(20),
    @strOption varchar(10),
    @nonZero int = 0
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, s.stk_code, s.stk_desc, s.model_code, m.brand_code, s.cat_code, h.mobile_type, h.qty
    FROM tbl_gen_stock_on_hand h
         INNER JOIN tbl_mst_stock s ON (s.stk_code = h.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
    WHERE l.loc_type = 'S'
      AND (ISNULL(@nonZero, 0) <> 1 OR ISNULL(h.qty, 0) <> 0)
      AND (ISNULL(@strOption, '') = '' OR h.mobile_type = @strOption)
      AND (ISNULL(@strStockCode, '') = '' OR s.stk_code = @strStockCode)
      AND (ISNULL(@strModelCode, '') = '' OR s.model_code = @strModelCode)
      AND (ISNULL(@strShwLocCode, '') = '' OR h.loc_code = @strShwLocCode)
      AND (ISNULL(@strLocation, '') = '' OR h.loc_code = @strLocation)
      AND (ISNULL(@strBrand, '') = '' OR m.brand_code = @strBrand)
      AND (ISNULL(@catCode, '') = '' OR s.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
      AND (NOT EXISTS (SELECT * FROM tbl_umt_location u WHERE u.user_code = @usercode)
           OR h.loc_code IN (SELECT u.loc_code FROM tbl_umt_location u WHERE u.user_code = @usercode))
    ORDER BY l.loc_name, s.stk_code
GO

-- The active stock codes a showroom has none of (clsShowroomReportHandler.listShwStockOnHandNot)
CREATE PROCEDURE spr_shw_stock_on_hand_not_avail
    @strStockCode varchar(35),
    @strModelCode varchar(20),
    @strShwLocCode varchar(20),
    @strLocation varchar(20),
    @catCode varchar(1000),
    @usercode varchar(20),
    @strBrand varchar(20)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, s.stk_code, s.stk_desc, s.model_code, m.brand_code, s.cat_code
    FROM tbl_mst_location l, tbl_mst_stock s
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
    WHERE l.loc_type = 'S'
      AND l.active = 'Y'
      AND s.active = 'Y'
      AND ISNULL((SELECT SUM(h.qty) FROM tbl_gen_stock_on_hand h WHERE h.loc_code = l.loc_code AND h.stk_code = s.stk_code), 0) <= 0
      AND (ISNULL(@strStockCode, '') = '' OR s.stk_code = @strStockCode)
      AND (ISNULL(@strModelCode, '') = '' OR s.model_code = @strModelCode)
      AND (ISNULL(@strShwLocCode, '') = '' OR l.loc_code = @strShwLocCode)
      AND (ISNULL(@strLocation, '') = '' OR l.loc_code = @strLocation)
      AND (ISNULL(@strBrand, '') = '' OR m.brand_code = @strBrand)
      AND (ISNULL(@catCode, '') = '' OR s.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
      AND (NOT EXISTS (SELECT * FROM tbl_umt_location u WHERE u.user_code = @usercode)
           OR l.loc_code IN (SELECT u.loc_code FROM tbl_umt_location u WHERE u.user_code = @usercode))
    ORDER BY l.loc_name, s.stk_code
GO

-- The same for one stock type (@strOption, the mobile_type; '' all)
-- (clsShowroomReportHandler.listShwStockOnHandNotWithoutServiceOption)
CREATE PROCEDURE spr_shw_stock_on_hand_not_avail_without_service_option
    @strStockCode varchar(35),
    @strModelCode varchar(20),
    @strShwLocCode varchar(20),
    @strLocation varchar(20),
    @catCode varchar(1000),
    @usercode varchar(20),
    @strBrand varchar(20),
    @strOption varchar(10)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, s.stk_code, s.stk_desc, s.model_code, m.brand_code, s.cat_code
    FROM tbl_mst_location l, tbl_mst_stock s
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
    WHERE l.loc_type = 'S'
      AND l.active = 'Y'
      AND s.active = 'Y'
      AND ISNULL((SELECT SUM(h.qty) FROM tbl_gen_stock_on_hand h WHERE h.loc_code = l.loc_code AND h.stk_code = s.stk_code
                  AND (ISNULL(@strOption, '') = '' OR h.mobile_type = @strOption)), 0) <= 0
      AND (ISNULL(@strStockCode, '') = '' OR s.stk_code = @strStockCode)
      AND (ISNULL(@strModelCode, '') = '' OR s.model_code = @strModelCode)
      AND (ISNULL(@strShwLocCode, '') = '' OR l.loc_code = @strShwLocCode)
      AND (ISNULL(@strLocation, '') = '' OR l.loc_code = @strLocation)
      AND (ISNULL(@strBrand, '') = '' OR m.brand_code = @strBrand)
      AND (ISNULL(@catCode, '') = '' OR s.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
      AND (NOT EXISTS (SELECT * FROM tbl_umt_location u WHERE u.user_code = @usercode)
           OR l.loc_code IN (SELECT u.loc_code FROM tbl_umt_location u WHERE u.user_code = @usercode))
    ORDER BY l.loc_name, s.stk_code
GO

-- The loaner phones (stock type LO or LI) the showrooms hold (clsShowroomReportHandler.listShwStockOnHandLoaner)
CREATE PROCEDURE spr_shw_stock_on_hand_Loaner_rpt
    @strStockCode varchar(35),
    @strModelCode varchar(20),
    @strShwLocCode varchar(20),
    @strLocation varchar(20),
    @catCode varchar(1000)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, s.stk_code, s.stk_desc, s.model_code, h.mobile_type, h.qty
    FROM tbl_gen_stock_on_hand h
         INNER JOIN tbl_mst_stock s ON (s.stk_code = h.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE h.mobile_type IN ('LO', 'LI')
      AND h.qty > 0
      AND (ISNULL(@strStockCode, '') = '' OR s.stk_code = @strStockCode)
      AND (ISNULL(@strModelCode, '') = '' OR s.model_code = @strModelCode)
      AND (ISNULL(@strShwLocCode, '') = '' OR h.loc_code = @strShwLocCode)
      AND (ISNULL(@strLocation, '') = '' OR h.loc_code = @strLocation)
      AND (ISNULL(@catCode, '') = '' OR s.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
    ORDER BY l.loc_name, s.stk_code
GO

-- The quantity of each stock code over the locations chosen (clsShowroomReportHandler.listFilterStockQuantity)
CREATE PROCEDURE spr_shw_stock_filter_qty_rpt
    @strStockCode varchar(35),
    @strModelCode varchar(20),
    @strLocation varchar(20),
    @catCode varchar(1000)
AS
    SET NOCOUNT ON
    SELECT s.stk_code, s.stk_desc, s.model_code, s.cat_code, SUM(h.qty) AS qty
    FROM tbl_gen_stock_on_hand h
         INNER JOIN tbl_mst_stock s ON (s.stk_code = h.stk_code)
    WHERE (ISNULL(@strStockCode, '') = '' OR s.stk_code = @strStockCode)
      AND (ISNULL(@strModelCode, '') = '' OR s.model_code = @strModelCode)
      AND (ISNULL(@strLocation, '') = '' OR h.loc_code = @strLocation)
      AND (ISNULL(@catCode, '') = '' OR s.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
    GROUP BY s.stk_code, s.stk_desc, s.model_code, s.cat_code
    ORDER BY s.stk_code
GO

-- Company stock --------------------------------------------------------------------------------

-- The company's stock on hand per stock code, all locations added up (clsShowroomReportHandler.listTotalStkOnHandReport)
CREATE PROCEDURE spr_tot_stk_onhand_rpt
    @strStockCode varchar(35),
    @strModelCode varchar(20),
    @strLocation varchar(20),
    @catCode varchar(1000),
    @usercode varchar(20)
AS
    SET NOCOUNT ON
    SELECT s.stk_code, s.stk_desc, s.model_code, s.cat_code, SUM(h.qty) AS qty
    FROM tbl_gen_stock_on_hand h
         INNER JOIN tbl_mst_stock s ON (s.stk_code = h.stk_code)
    WHERE (ISNULL(@strStockCode, '') = '' OR s.stk_code = @strStockCode)
      AND (ISNULL(@strModelCode, '') = '' OR s.model_code = @strModelCode)
      AND (ISNULL(@strLocation, '') = '' OR h.loc_code = @strLocation)
      AND (ISNULL(@catCode, '') = '' OR s.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
      AND (NOT EXISTS (SELECT * FROM tbl_umt_location u WHERE u.user_code = @usercode)
           OR h.loc_code IN (SELECT u.loc_code FROM tbl_umt_location u WHERE u.user_code = @usercode))
    GROUP BY s.stk_code, s.stk_desc, s.model_code, s.cat_code
    ORDER BY s.stk_code
GO

-- The stock on hand per location and stock code (clsShowroomReportHandler.ListStkOnHandDataSet
-- and ListStkOnHandReader, which sends no user)
CREATE PROCEDURE spr_list_stock_on_hand
    @strStockCode varchar(35),
    @strModelCode varchar(20),
    @strLocation varchar(20),
    @catCode varchar(1000),
    @userCode varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, s.stk_code, s.stk_desc, s.model_code, s.cat_code, h.mobile_type, h.qty
    FROM tbl_gen_stock_on_hand h
         INNER JOIN tbl_mst_stock s ON (s.stk_code = h.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE (ISNULL(@strStockCode, '') = '' OR s.stk_code = @strStockCode)
      AND (ISNULL(@strModelCode, '') = '' OR s.model_code = @strModelCode)
      AND (ISNULL(@strLocation, '') = '' OR h.loc_code = @strLocation)
      AND (ISNULL(@catCode, '') = '' OR s.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
      AND (NOT EXISTS (SELECT * FROM tbl_umt_location u WHERE u.user_code = @userCode)
           OR h.loc_code IN (SELECT u.loc_code FROM tbl_umt_location u WHERE u.user_code = @userCode))
    ORDER BY l.loc_name, s.stk_code
GO

-- The stock on hand as the snapshot of the day @stkDate (mm/dd/yyyy) kept it
-- (clsShowroomReportHandler.ListStkOnHandDataSetHistory)
CREATE PROCEDURE spr_list_stock_on_hand_history
    @strStockCode varchar(35),
    @strModelCode varchar(20),
    @strLocation varchar(20),
    @catCode varchar(1000),
    @userCode varchar(20),
    @stkDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, s.stk_code, s.stk_desc, s.model_code, s.cat_code, h.mobile_type, h.qty
    FROM tbl_str_snapshot h
         INNER JOIN tbl_mst_stock s ON (s.stk_code = h.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE h.created_dt >= CONVERT(datetime, @stkDate, 101)
      AND h.created_dt < DATEADD(day, 1, CONVERT(datetime, @stkDate, 101))
      AND (ISNULL(@strStockCode, '') = '' OR s.stk_code = @strStockCode)
      AND (ISNULL(@strModelCode, '') = '' OR s.model_code = @strModelCode)
      AND (ISNULL(@strLocation, '') = '' OR h.loc_code = @strLocation)
      AND (ISNULL(@catCode, '') = '' OR s.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
      AND (NOT EXISTS (SELECT * FROM tbl_umt_location u WHERE u.user_code = @userCode)
           OR h.loc_code IN (SELECT u.loc_code FROM tbl_umt_location u WHERE u.user_code = @userCode))
    ORDER BY l.loc_name, s.stk_code
GO

-- The stock on hand per location and stock code of one brand ('' all)
-- (clsShowroomReportHandler.ListStkOnHandDataSetBrand)
CREATE PROCEDURE spr_list_stock_on_hand_brand
    @strStockCode varchar(35),
    @strModelCode varchar(20),
    @strLocation varchar(20),
    @catCode varchar(1000),
    @userCode varchar(20),
    @brandCode varchar(20)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, s.stk_code, s.stk_desc, s.model_code, m.brand_code, s.cat_code, h.mobile_type, h.qty
    FROM tbl_gen_stock_on_hand h
         INNER JOIN tbl_mst_stock s ON (s.stk_code = h.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
    WHERE (ISNULL(@strStockCode, '') = '' OR s.stk_code = @strStockCode)
      AND (ISNULL(@strModelCode, '') = '' OR s.model_code = @strModelCode)
      AND (ISNULL(@strLocation, '') = '' OR h.loc_code = @strLocation)
      AND (ISNULL(@brandCode, '') = '' OR m.brand_code = @brandCode)
      AND (ISNULL(@catCode, '') = '' OR s.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
      AND (NOT EXISTS (SELECT * FROM tbl_umt_location u WHERE u.user_code = @userCode)
           OR h.loc_code IN (SELECT u.loc_code FROM tbl_umt_location u WHERE u.user_code = @userCode))
    ORDER BY l.loc_name, s.stk_code
GO

-- The salable stock (type SL) of a stock code ('' all) at the user's own location
-- (clsShowroomReportHandler.listSalableStockOnHand)
CREATE PROCEDURE spr_salable_stk_on_hand
    @user_code varchar(20),
    @stk_code varchar(35)
AS
    SET NOCOUNT ON
    SELECT h.loc_code, s.stk_code, s.stk_desc, s.sel_price, h.qty
    FROM tbl_gen_stock_on_hand h
         INNER JOIN tbl_mst_stock s ON (s.stk_code = h.stk_code)
         INNER JOIN tbl_mst_user u ON (u.loc_code = h.loc_code)
    WHERE u.user_code = @user_code
      AND h.mobile_type = 'SL'
      AND h.qty > 0
      AND (ISNULL(@stk_code, '') = '' OR s.stk_code = @stk_code)
    ORDER BY s.stk_code
GO

-- Unsold serials and aged stock -----------------------------------------------------------------

-- The serial numbers of a category still unsold (type SL) at a location, oldest first, with their
-- age in days (clsShowroomReportHandler.listShwNotSoldSLNO)
CREATE PROCEDURE spr_shw_not_sold_SLNO
    @loc_code varchar(20),
    @cat_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT l.loc_name, w.loc_code, w.mobile_slno, w.stk_code, s.model_code, s.stk_desc,
           CONVERT(varchar(10), w.created_dt, 102) AS created_dt, DATEDIFF(day, w.created_dt, getdate()) AS dif
    FROM tbl_gen_warranty w
         INNER JOIN tbl_mst_stock s ON (s.stk_code = w.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = w.loc_code)
    WHERE w.mobile_type = 'SL'
      AND w.loc_code = @loc_code
      AND s.cat_code = @cat_code
    ORDER BY w.created_dt, w.mobile_slno
GO

-- The same per stock code: how many serials and the oldest one's age in days
-- (clsShowroomReportHandler.listShwNotSoldSLNO2)
CREATE PROCEDURE spr_shw_not_sold_SLNO2
    @loc_code varchar(20),
    @cat_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT l.loc_name, w.loc_code, w.stk_code, s.model_code, s.stk_desc, COUNT(*) AS qty,
           MAX(DATEDIFF(day, w.created_dt, getdate())) AS dif
    FROM tbl_gen_warranty w
         INNER JOIN tbl_mst_stock s ON (s.stk_code = w.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = w.loc_code)
    WHERE w.mobile_type = 'SL'
      AND w.loc_code = @loc_code
      AND s.cat_code = @cat_code
    GROUP BY l.loc_name, w.loc_code, w.stk_code, s.model_code, s.stk_desc
    ORDER BY w.stk_code
GO

-- The unsold serials of a category, brand ('' all) and model ('' all) at every location
-- (clsShowroomReportHandler.listShwNotSoldSLNOByModel)
CREATE PROCEDURE spr_shw_not_sold_SLNO_ByModel
    @cat_code varchar(20),
    @brand_code varchar(20),
    @model_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT l.loc_name, w.loc_code, w.mobile_slno, w.stk_code, s.model_code, s.stk_desc,
           CONVERT(varchar(10), w.created_dt, 102) AS created_dt, DATEDIFF(day, w.created_dt, getdate()) AS dif
    FROM tbl_gen_warranty w
         INNER JOIN tbl_mst_stock s ON (s.stk_code = w.stk_code)
         INNER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = w.loc_code)
    WHERE w.mobile_type = 'SL'
      AND s.cat_code = @cat_code
      AND (ISNULL(@brand_code, '') = '' OR m.brand_code = @brand_code)
      AND (ISNULL(@model_code, '') = '' OR s.model_code = @model_code)
    ORDER BY l.loc_name, w.created_dt, w.mobile_slno
GO

-- The models the locations in @locations ('A','B') hold but sold none of in the last @numDays days
-- (clsShowroomReportHandler.notSoldModels)
CREATE PROCEDURE spr_shw_notSold_models
    @locations varchar(8000),
    @numDays int
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, s.model_code, SUM(h.qty) AS qty
    FROM tbl_gen_stock_on_hand h
         INNER JOIN tbl_mst_stock s ON (s.stk_code = h.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE h.qty > 0
      AND h.loc_code IN (SELECT item FROM dbo.udf_split_list(@locations))
      AND NOT EXISTS (SELECT * FROM tbl_sal_invoice_hdr ih
                      INNER JOIN tbl_sal_invoice_det id ON (id.inv_no = ih.inv_no)
                      WHERE ih.loc_code = h.loc_code AND id.model_code = s.model_code
                        AND ih.trn_dt >= DATEADD(day, -@numDays, getdate()))
    GROUP BY l.loc_code, l.loc_name, s.model_code
    ORDER BY l.loc_name, s.model_code
GO

-- The unsold serials of a category ('' all), brand ('' all) and showroom ('' all) by age:
-- how many are up to 30, 31 to 60, 61 to 90 and over 90 days old
-- (clsShowroomReportHandler.showroomAgedStocks)
CREATE PROCEDURE spr_shw_showroom_aged_stocks
    @cat_code varchar(20),
    @brand_code varchar(20),
    @loc_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, w.stk_code, s.stk_desc, COUNT(*) AS qty,
           SUM(CASE WHEN DATEDIFF(day, w.created_dt, getdate()) <= 30 THEN 1 ELSE 0 END) AS days_0_30,
           SUM(CASE WHEN DATEDIFF(day, w.created_dt, getdate()) BETWEEN 31 AND 60 THEN 1 ELSE 0 END) AS days_31_60,
           SUM(CASE WHEN DATEDIFF(day, w.created_dt, getdate()) BETWEEN 61 AND 90 THEN 1 ELSE 0 END) AS days_61_90,
           SUM(CASE WHEN DATEDIFF(day, w.created_dt, getdate()) > 90 THEN 1 ELSE 0 END) AS days_over_90
    FROM tbl_gen_warranty w
         INNER JOIN tbl_mst_stock s ON (s.stk_code = w.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = w.loc_code)
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
    WHERE w.mobile_type = 'SL'
      AND l.loc_type = 'S'
      AND (ISNULL(@cat_code, '') = '' OR s.cat_code = @cat_code)
      AND (ISNULL(@brand_code, '') = '' OR m.brand_code = @brand_code)
      AND (ISNULL(@loc_code, '') = '' OR w.loc_code = @loc_code)
    GROUP BY l.loc_code, l.loc_name, w.stk_code, s.stk_desc
    ORDER BY l.loc_name, w.stk_code
GO

-- Where a serial number went: its transfers, sales, returns and service orders, in date order
-- (clsShowroomReportHandler.MovementSlno)
CREATE PROCEDURE spr_mst_movement_SLNO
    @mobile_slno varchar(30)
AS
    SET NOCOUNT ON
    SELECT v.trn_dt, v.trn_type, v.doc_no, v.from_loc, v.to_loc
    FROM (SELECT h.trn_dt, 'Transfer' AS trn_type, h.trf_no AS doc_no, d.from_loc_code AS from_loc, d.to_loc_code AS to_loc
          FROM tbl_str_transfer_det d INNER JOIN tbl_str_transfer_hdr h ON (h.trf_no = d.trf_no)
          WHERE d.mobile_slno = @mobile_slno
          UNION ALL
          SELECT h.trn_dt, 'Sale', h.inv_no, h.loc_code, NULL
          FROM tbl_sal_invoice_det d INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
          WHERE d.mobile_slno = @mobile_slno
          UNION ALL
          SELECT r.trn_dt, 'Return', r.ret_no, NULL, r.loc_code
          FROM tbl_sal_return_hdr r
               INNER JOIN tbl_sal_return_det rd ON (rd.ret_no = r.ret_no)
               INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = r.custm_inv_no AND d.line_no = rd.inv_line_no)
          WHERE d.mobile_slno = @mobile_slno
          UNION ALL
          SELECT o.trn_dt, 'Service order', o.ord_no, o.loc_code, o.wksp_code
          FROM tbl_ser_order o
          WHERE o.mobile_slno = @mobile_slno) v
    ORDER BY v.trn_dt, v.doc_no
GO

-- Sales ------------------------------------------------------------------------------------------

-- Sales less returns per location of the type @shw_type (loc_type2; '' all) from @date_from to
-- @date_to (yyyy-MM-dd, whole days), in the categories @catCode
-- (clsShowroomReportHandler.listSalesRep)
CREATE PROCEDURE spr_shw_sales_rpt
    @date_from varchar(20),
    @date_to varchar(20),
    @shw_type varchar(10),
    @catCode varchar(1000)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name, SUM(v.qty) AS qty, SUM(v.amount) AS amount
    FROM (SELECT h.loc_code, h.trn_dt, d.cat_code, ISNULL(d.qty, 0) AS qty, ISNULL(d.final_price, 0) AS amount
          FROM tbl_sal_invoice_hdr h INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
          UNION ALL
          SELECT r.loc_code, r.trn_dt, rd.cat_code, -ISNULL(rd.inv_qty, 0), -ISNULL(rd.rev_amt, 0)
          FROM tbl_sal_return_hdr r INNER JOIN tbl_sal_return_det rd ON (rd.ret_no = r.ret_no)) v
         INNER JOIN tbl_mst_location l ON (l.loc_code = v.loc_code)
    WHERE v.trn_dt >= CONVERT(datetime, @date_from, 120)
      AND v.trn_dt < DATEADD(day, 1, CONVERT(datetime, @date_to, 120))
      AND (ISNULL(@shw_type, '') = '' OR l.loc_type2 = @shw_type)
      AND (ISNULL(@catCode, '') = '' OR v.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
    GROUP BY l.loc_code, l.loc_name
    ORDER BY l.loc_name
GO

-- The quantity sold per day of the month and model at a location, in the categories @catCode
-- (clsShowroomReportHandler.listDailyCumulative)
CREATE PROCEDURE spr_sal_select_daily_model_wise
    @month int,
    @year int,
    @loc_code varchar(20),
    @catCode varchar(1000)
AS
    SET NOCOUNT ON
    SELECT DAY(h.trn_dt) AS trn_day, d.model_code, SUM(d.qty) AS qty
    FROM tbl_sal_invoice_hdr h INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
    WHERE MONTH(h.trn_dt) = @month
      AND YEAR(h.trn_dt) = @year
      AND h.loc_code = @loc_code
      AND (ISNULL(@catCode, '') = '' OR d.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
    GROUP BY DAY(h.trn_dt), d.model_code
    ORDER BY DAY(h.trn_dt), d.model_code
GO

-- The same for the quantities returned (clsShowroomReportHandler.listDailyCumulative)
CREATE PROCEDURE spr_sal_select_dailyReturn_model_wise
    @month int,
    @year int,
    @loc_code varchar(20),
    @catCode varchar(1000)
AS
    SET NOCOUNT ON
    SELECT DAY(r.trn_dt) AS trn_day, s.model_code, SUM(rd.inv_qty) AS qty
    FROM tbl_sal_return_hdr r
         INNER JOIN tbl_sal_return_det rd ON (rd.ret_no = r.ret_no)
         INNER JOIN tbl_mst_stock s ON (s.stk_code = rd.stk_code)
    WHERE MONTH(r.trn_dt) = @month
      AND YEAR(r.trn_dt) = @year
      AND r.loc_code = @loc_code
      AND (ISNULL(@catCode, '') = '' OR rd.cat_code IN (SELECT item FROM dbo.udf_split_list(@catCode)))
    GROUP BY DAY(r.trn_dt), s.model_code
    ORDER BY DAY(r.trn_dt), s.model_code
GO

-- Distribution study -------------------------------------------------------------------------------

-- The daily distribution study's lines that move nothing: stock codes a location was to get from
-- another with a quantity of 0 (clsShowroomReportHandler.GetDailyNotDistributionStudyResult)
CREATE PROCEDURE spr_from_parent_to_child_daily_Zero_Qty
AS
    SET NOCOUNT ON
    SELECT disLoc.loc_name AS dis_loc_name, srcLoc.loc_name AS src_loc_name, s.model_code, s.stk_code, s.stk_desc
    FROM tbl_mst_Distribution_stk_between_loc_by_Child_daily d
         INNER JOIN tbl_mst_stock s ON (s.stk_code = d.stk_code)
         INNER JOIN tbl_mst_location disLoc ON (disLoc.loc_code = d.disLoc_code)
         INNER JOIN tbl_mst_location srcLoc ON (srcLoc.loc_code = d.srcLoc_code)
    WHERE ISNULL(d.qty, 0) = 0
    ORDER BY s.stk_code, disLoc.loc_name
GO

-- Sales-rep evaluation --------------------------------------------------------------------------------

-- Fills Srep_Temp_finalReport for the viewer @viewerUserCode with the evaluation of the sales rep
-- @userCode from @startDate to @endDate (dd/mm/yyyy, whole days): per customer of the rep
-- (the customers of the regions whose salesrep_code is the rep) the visits made, visits per week against the one a week
-- asked for, and the quantity and amount sold (clsShowroomReportHandler.listSalesRepEvaluation
-- runs it with its arguments in this order)
CREATE PROCEDURE spr_srepEvaluateReport
    @startDate varchar(20),
    @endDate varchar(20),
    @userCode varchar(20),
    @viewerUserCode varchar(20)
AS
    SET NOCOUNT ON
    DECLARE @from datetime, @to datetime, @weeks decimal(12,2)
    SET @from = CONVERT(datetime, @startDate, 103)
    SET @to = DATEADD(day, 1, CONVERT(datetime, @endDate, 103))
    SET @weeks = DATEDIFF(day, @from, @to) / 7.0
    IF @weeks < 1 SET @weeks = 1
    DELETE FROM Srep_Temp_finalReport WHERE viewer_user_code = @viewerUserCode AND user_code = @userCode
    INSERT INTO Srep_Temp_finalReport (customerClassId, customerName, customerClassName, numVisitsDone, factorVisitsDone,
                factorVisitsAssigned, isVisitFactorAchevied, soldQuantity, minSoldAmount, isSaleFactorAchieved,
                viewer_user_code, user_code)
    SELECT v.custm_class, v.custm_name, v.class, v.visits, v.visits / @weeks, 1,
           CASE WHEN v.visits / @weeks >= 1 THEN 'Y' ELSE 'N' END,
           v.sold_qty, v.sold_amt, CASE WHEN v.sold_qty > 0 THEN 'Y' ELSE 'N' END,
           @viewerUserCode, @userCode
    FROM (SELECT c.custm_class, c.custm_name, cc.class,
                 (SELECT COUNT(*) FROM tbl_sal_visit sv
                  WHERE sv.custm_code = c.custm_code AND sv.user_code = @userCode
                    AND sv.visit_dt >= @from AND sv.visit_dt < @to) AS visits,
                 ISNULL((SELECT SUM(d.qty) FROM tbl_sal_invoice_hdr h INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
                         WHERE h.custm_code = c.custm_code AND h.trn_dt >= @from AND h.trn_dt < @to), 0) AS sold_qty,
                 ISNULL((SELECT SUM(d.final_price) FROM tbl_sal_invoice_hdr h INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
                         WHERE h.custm_code = c.custm_code AND h.trn_dt >= @from AND h.trn_dt < @to), 0) AS sold_amt
          FROM tbl_mst_customer c
               INNER JOIN tbl_mst_region r ON (r.region_code = c.region_code)
               LEFT OUTER JOIN tbl_mst_customer_class cc ON (cc.clsId = c.custm_class)
          WHERE r.salesrep_code = @userCode) v
GO

-- Auto requisition ---------------------------------------------------------------------------------
-- @cats is the category list quoted once more ('''01'',''02'''); only its codes count.

-- What the location @loc_code should ask for to reach the stock levels (clsShowroomReportHandler.autoRequisition)
CREATE PROCEDURE spr_shw_Auto_Requisite
    @loc_code varchar(20),
    @cats varchar(1000)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, stk_code, stk_desc, [level], qty_on_hand, req_qty
    FROM view_shw_auto_requisite
    WHERE loc_code = @loc_code
      AND cat_code IN (SELECT item FROM dbo.udf_split_list(@cats))
    ORDER BY stk_code
GO

-- The same for the showrooms (loc_type S) the store @loc_code supplies (warehouse_code)
-- (clsShowroomReportHandler.autoRequisitionShowrooms)
CREATE PROCEDURE spr_shw_Auto_Requisite_showrooms
    @loc_code varchar(20),
    @cats varchar(1000)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, stk_code, stk_desc, [level], qty_on_hand, req_qty
    FROM view_shw_auto_requisite
    WHERE warehouse_code = @loc_code
      AND loc_type = 'S'
      AND cat_code IN (SELECT item FROM dbo.udf_split_list(@cats))
    ORDER BY loc_name, stk_code
GO

-- The same for the salesmen (loc_type2 M) the store @loc_code supplies
-- (clsShowroomReportHandler.autoRequisitionSalesmen)
CREATE PROCEDURE spr_shw_Auto_Requisite_salesmen
    @loc_code varchar(20),
    @cats varchar(1000)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, stk_code, stk_desc, [level], qty_on_hand, req_qty
    FROM view_shw_auto_requisite
    WHERE warehouse_code = @loc_code
      AND loc_type2 = 'M'
      AND cat_code IN (SELECT item FROM dbo.udf_split_list(@cats))
    ORDER BY loc_name, stk_code
GO

-- The same for the stores (loc_type G) the store @loc_code supplies
-- (clsShowroomReportHandler.autoRequisitionSubStores)
CREATE PROCEDURE spr_shw_Auto_Requisite_substores
    @loc_code varchar(20),
    @cats varchar(1000)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, stk_code, stk_desc, [level], qty_on_hand, req_qty
    FROM view_shw_auto_requisite
    WHERE warehouse_code = @loc_code
      AND loc_type = 'G'
      AND cat_code IN (SELECT item FROM dbo.udf_split_list(@cats))
    ORDER BY loc_name, stk_code
GO
