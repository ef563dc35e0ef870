-- Service reports (clsSerReportHandler, clsSerNokiaRepHandler): workshop, technician, pending,
-- dispatch, swap, spare consumption, reorder, lifetime, calibration, call-centre and STS reports.
-- A location or technician given as '' or 'All' means every one. Dates sent as DateTime values are
-- whole days (from 00:00 of the first to the end of the last); dates sent as text are yyyy-MM-dd
-- (style 120) unless noted.

-- ---------------------------------------------------------------------------------------------
-- Workshop model-wise report: orders received per workshop and model, how many are done (15)
-- and how many are still open (clsSerReportHandler.GetWkspModelWiseRep)
CREATE PROCEDURE spr_ser_WkspModelWise
    @strLoc varchar(20),
    @strDateFrom datetime,
    @strDateTo datetime,
    @locType varchar(1) = 'W'
AS
    SET NOCOUNT ON
    SELECT loc.loc_code, loc.loc_name, o.model_code, COUNT(*) AS total,
           SUM(CASE WHEN o.status = 15 THEN 1 ELSE 0 END) AS done,
           SUM(CASE WHEN o.status IN (15, 18) THEN 0 ELSE 1 END) AS pending
    FROM tbl_ser_order o
         INNER JOIN tbl_mst_location loc ON (loc.loc_code = o.wksp_code)
    WHERE loc.loc_type = @locType
      AND (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
      AND o.trn_dt >= @strDateFrom AND o.trn_dt < dateadd(day, 1, @strDateTo)
    GROUP BY loc.loc_code, loc.loc_name, o.model_code
    ORDER BY loc.loc_name, o.model_code
GO

-- ---------------------------------------------------------------------------------------------
-- Technician performance: orders per technician and model (spr_ser_TechModelwise), per
-- technician (spr_ser_Technician), and the orders of one technician by name (spr_tech_rpt)
CREATE PROCEDURE spr_ser_TechModelwise
    @strtech varchar(20),
    @strDateFrom datetime,
    @strDateTo datetime
AS
    SET NOCOUNT ON
    SELECT o.tech_code, u.user_name, o.model_code, COUNT(*) AS total,
           SUM(CASE WHEN o.status = 15 THEN 1 ELSE 0 END) AS done
    FROM tbl_ser_order o
         INNER JOIN tbl_mst_user u ON (u.user_code = o.tech_code)
    WHERE (@strtech IN ('', 'All') OR o.tech_code = @strtech)
      AND o.trn_dt >= @strDateFrom AND o.trn_dt < dateadd(day, 1, @strDateTo)
    GROUP BY o.tech_code, u.user_name, o.model_code
    ORDER BY u.user_name, o.model_code
GO

CREATE PROCEDURE spr_ser_Technician
    @strtech varchar(20),
    @strDateFrom datetime,
    @strDateTo datetime
AS
    SET NOCOUNT ON
    SELECT o.tech_code, u.user_name, COUNT(*) AS total,
           SUM(CASE WHEN o.status = 15 THEN 1 ELSE 0 END) AS done,
           SUM(CASE WHEN o.status IN (15, 18) THEN 0 ELSE 1 END) AS pending,
           SUM(CASE WHEN o.qlty_approved_status = 'A' THEN 1 ELSE 0 END) AS qc_approved
    FROM tbl_ser_order o
         INNER JOIN tbl_mst_user u ON (u.user_code = o.tech_code)
    WHERE (@strtech IN ('', 'All') OR o.tech_code = @strtech)
      AND o.trn_dt >= @strDateFrom AND o.trn_dt < dateadd(day, 1, @strDateTo)
    GROUP BY o.tech_code, u.user_name
    ORDER BY u.user_name
GO

CREATE PROCEDURE spr_tech_rpt
    @dtfrom varchar(10),
    @dtto varchar(10),
    @user_name varchar(100)
AS
    SET NOCOUNT ON
    SELECT u.user_name, o.ord_no, o.mobile_slno, o.model_code, o.trn_dt, o.logistic_out_dt, o.status,
           o.billing_type, h.labour_charge, h.total_spares_charge
    FROM tbl_ser_order o
         INNER JOIN tbl_mst_user u ON (u.user_code = o.tech_code)
         LEFT OUTER JOIN tbl_ser_ord_estimate_hdr h ON (h.ord_no = o.ord_no)
    WHERE (@user_name IN ('', 'All') OR u.user_name = @user_name)
      AND o.trn_dt >= convert(datetime, @dtfrom, 120)
      AND o.trn_dt < dateadd(day, 1, convert(datetime, @dtto, 120))
    ORDER BY u.user_name, o.ord_no
GO

-- ---------------------------------------------------------------------------------------------
-- Workshop maintenance, daily and order-summary reports

-- The charges of the orders a workshop received
CREATE PROCEDURE spr_ser_Maintenance
    @strLoc varchar(20),
    @strDateFrom datetime,
    @strDateTo datetime
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.mobile_slno, o.model_code, o.billing_type, o.trn_dt, o.status,
           isnull(h.labour_charge, 0) AS labour_charge, isnull(h.wksp_charge, 0) AS wksp_charge,
           isnull(h.total_spares_charge, 0) AS total_spares_charge,
           isnull(h.maintenance_disc, 0) AS maintenance_disc,
           isnull(h.labour_charge, 0) + isnull(h.wksp_charge, 0) + isnull(h.total_spares_charge, 0)
               + isnull(h.maintenance_disc, 0) AS net_estimate
    FROM tbl_ser_order o
         LEFT OUTER JOIN tbl_ser_ord_estimate_hdr h ON (h.ord_no = o.ord_no)
    WHERE (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
      AND o.trn_dt >= @strDateFrom AND o.trn_dt < dateadd(day, 1, @strDateTo)
    ORDER BY o.ord_no
GO

-- Orders a workshop (@strLoc) received from a showroom (@Loc) per day, by billing type
CREATE PROCEDURE spr_ser_daily_report
    @strLoc varchar(20),
    @strDateFrom datetime,
    @strDateTo datetime,
    @Loc varchar(20) = ''
AS
    SET NOCOUNT ON
    SELECT convert(varchar(10), o.trn_dt, 120) AS trn_day, COUNT(*) AS received,
           SUM(CASE WHEN o.billing_type = 'F' THEN 1 ELSE 0 END) AS full_charge,
           SUM(CASE WHEN o.billing_type = 'C' THEN 1 ELSE 0 END) AS warranty_charge,
           SUM(CASE WHEN o.billing_type = 'W' THEN 1 ELSE 0 END) AS warranty,
           SUM(CASE WHEN o.status = 15 THEN 1 ELSE 0 END) AS done
    FROM tbl_ser_order o
    WHERE (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
      AND (@Loc IN ('', 'All') OR o.loc_code = @Loc)
      AND o.trn_dt >= @strDateFrom AND o.trn_dt < dateadd(day, 1, @strDateTo)
    GROUP BY convert(varchar(10), o.trn_dt, 120)
    ORDER BY convert(varchar(10), o.trn_dt, 120)
GO

-- Orders received and sent out per workshop
CREATE PROCEDURE spr_ser_dailyDetails_report
    @strDateFrom datetime,
    @strDateTo datetime
AS
    SET NOCOUNT ON
    SELECT loc.loc_code, loc.loc_name,
           SUM(CASE WHEN o.trn_dt >= @strDateFrom AND o.trn_dt < dateadd(day, 1, @strDateTo) THEN 1 ELSE 0 END) AS received,
           SUM(CASE WHEN o.logistic_out_dt >= @strDateFrom AND o.logistic_out_dt < dateadd(day, 1, @strDateTo) THEN 1 ELSE 0 END) AS sent_out
    FROM tbl_ser_order o
         INNER JOIN tbl_mst_location loc ON (loc.loc_code = o.wksp_code)
    WHERE (o.trn_dt >= @strDateFrom AND o.trn_dt < dateadd(day, 1, @strDateTo))
       OR (o.logistic_out_dt >= @strDateFrom AND o.logistic_out_dt < dateadd(day, 1, @strDateTo))
    GROUP BY loc.loc_code, loc.loc_name
    ORDER BY loc.loc_name
GO

-- Orders created per showroom, by billing type and state
CREATE PROCEDURE spr_ser_order_view
    @strLoc varchar(20),
    @strDateFrom varchar(10),
    @strDateTo varchar(10)
AS
    SET NOCOUNT ON
    SELECT o.loc_code, loc.loc_name, COUNT(*) AS total,
           SUM(CASE WHEN o.billing_type = 'F' THEN 1 ELSE 0 END) AS full_charge,
           SUM(CASE WHEN o.billing_type = 'C' THEN 1 ELSE 0 END) AS warranty_charge,
           SUM(CASE WHEN o.billing_type = 'W' THEN 1 ELSE 0 END) AS warranty,
           SUM(CASE WHEN o.status = 15 THEN 1 ELSE 0 END) AS done,
           SUM(CASE WHEN o.status IN (15, 18) THEN 0 ELSE 1 END) AS pending
    FROM tbl_ser_order o
         LEFT OUTER JOIN tbl_mst_location loc ON (loc.loc_code = o.loc_code)
    WHERE (@strLoc IN ('', 'All') OR o.loc_code = @strLoc)
      AND o.trn_dt >= convert(datetime, @strDateFrom, 120)
      AND o.trn_dt < dateadd(day, 1, convert(datetime, @strDateTo, 120))
    GROUP BY o.loc_code, loc.loc_name
    ORDER BY o.loc_code
GO

-- ---------------------------------------------------------------------------------------------
-- Void-warranty report: warranties by set and void flag, changed from @fromDate to @toDate
-- (dd/mm/yyyy as the page gives them; '' = no bound), optionally of one serial
CREATE PROCEDURE spr_ser_void_wty
    @mobile_slno varchar(30),
    @fromDate varchar(20),
    @toDate varchar(20),
    @fset varchar(10),
    @wty varchar(1)
AS
    SET NOCOUNT ON
    SELECT w.mobile_slno, w.model_code, w.stk_code, w.fcc_set, w.void_wty, w.wty_start_dt, w.wty_end_dt,
           w.last_ser_ord_no, w.remarks, w.upd_by, w.upd_dt
    FROM tbl_gen_warranty w
    WHERE (isnull(@mobile_slno, '') = '' OR w.mobile_slno = @mobile_slno)
      AND (isnull(@fset, '') IN ('', 'All') OR w.fcc_set = @fset)
      AND (isnull(@wty, '') = '' OR w.void_wty = @wty)
      AND (isnull(@fromDate, '') = '' OR w.upd_dt >= convert(datetime, @fromDate, 103))
      AND (isnull(@toDate, '') = '' OR w.upd_dt < dateadd(day, 1, convert(datetime, @toDate, 103)))
    ORDER BY w.mobile_slno
GO

-- ---------------------------------------------------------------------------------------------
-- Pending, delayed, waiting and due phones: open orders (status neither 15 done nor 18 moved)

-- Open orders created in the range, by showroom and workshop
CREATE PROCEDURE spr_ser_PendingOrder_report
    @shwLoc varchar(20),
    @wkspLoc varchar(20),
    @strDateFrom varchar(10),
    @strDateTo varchar(10)
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.trn_dt, o.mobile_slno, o.model_code, o.billing_type, o.status,
           o.loc_code, shw.loc_name AS showroom, o.wksp_code, wksp.loc_name AS workshop,
           datediff(day, o.trn_dt, getdate()) AS days
    FROM tbl_ser_order o
         LEFT OUTER JOIN tbl_mst_location shw ON (shw.loc_code = o.loc_code)
         LEFT OUTER JOIN tbl_mst_location wksp ON (wksp.loc_code = o.wksp_code)
    WHERE o.status NOT IN (15, 18)
      AND (@shwLoc IN ('', 'All') OR o.loc_code = @shwLoc)
      AND (@wkspLoc IN ('', 'All') OR o.wksp_code = @wkspLoc)
      AND o.trn_dt >= convert(datetime, @strDateFrom, 120)
      AND o.trn_dt < dateadd(day, 1, convert(datetime, @strDateTo, 120))
    ORDER BY o.trn_dt
GO

-- Open orders at a workshop, by technician
CREATE PROCEDURE spr_ser_PendingPhone_report
    @strLoc varchar(20),
    @strTech varchar(20)
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.trn_dt, o.mobile_slno, o.model_code, o.billing_type, o.status, o.tech_code,
           u.user_name AS tech_name, datediff(day, o.trn_dt, getdate()) AS days
    FROM tbl_ser_order o
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = o.tech_code)
    WHERE o.status NOT IN (15, 18)
      AND (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
      AND (@strTech IN ('', 'All') OR o.tech_code = @strTech)
    ORDER BY o.trn_dt
GO

-- The same with the customer and the reported problem
CREATE PROCEDURE spr_ser_PendingPhone_report_new
    @strLoc varchar(20),
    @strTech varchar(20)
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.trn_dt, o.mobile_slno, o.model_code, o.billing_type, o.status, o.tech_code,
           u.user_name AS tech_name, c.custm_name, c.phone1, o.rpt_problem, o.wksp_rmk,
           datediff(day, o.trn_dt, getdate()) AS days
    FROM tbl_ser_order o
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = o.tech_code)
         LEFT OUTER JOIN tbl_mst_customer c ON (c.custm_code = o.custm_code)
    WHERE o.status NOT IN (15, 18)
      AND (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
      AND (@strTech IN ('', 'All') OR o.tech_code = @strTech)
    ORDER BY o.trn_dt
GO

-- Open orders past their delivery date
CREATE PROCEDURE spr_ser_delay_report
    @locCode varchar(20),
    @tecCode varchar(20)
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.trn_dt, o.deliv_date, o.mobile_slno, o.model_code, o.status, o.tech_code,
           u.user_name AS tech_name, datediff(day, o.deliv_date, getdate()) AS days_late
    FROM tbl_ser_order o
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = o.tech_code)
    WHERE o.status NOT IN (15, 18)
      AND o.deliv_date < convert(datetime, convert(varchar(10), getdate(), 120), 120)
      AND (@locCode IN ('', 'All') OR o.wksp_code = @locCode)
      AND (@tecCode IN ('', 'All') OR o.tech_code = @tecCode)
    ORDER BY o.deliv_date
GO

-- Open orders flagged as waiting (tbl_ser_order_waiting, clsSerOrderHandler.setWaiting)
CREATE PROCEDURE spr_ser_waiting_report
    @locCode varchar(20),
    @tecCode varchar(20)
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.trn_dt, o.mobile_slno, o.model_code, o.status, o.tech_code,
           u.user_name AS tech_name, wt.wait_status, datediff(day, o.trn_dt, getdate()) AS days
    FROM tbl_ser_order o
         INNER JOIN tbl_ser_order_waiting wt ON (wt.ord_no = o.ord_no)
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = o.tech_code)
    WHERE o.status NOT IN (15, 18)
      AND wt.wait_status = 'Y'
      AND (@locCode IN ('', 'All') OR o.wksp_code = @locCode)
      AND (@tecCode IN ('', 'All') OR o.tech_code = @tecCode)
    ORDER BY o.trn_dt
GO

-- Open orders due for delivery today or earlier; @showAll = 'Y' lists every open order with its date
CREATE PROCEDURE spr_ser_due_report
    @locCode varchar(20),
    @tecCode varchar(20),
    @showAll varchar(1) = 'N'
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.trn_dt, o.deliv_date, o.mobile_slno, o.model_code, o.status, o.tech_code,
           u.user_name AS tech_name
    FROM tbl_ser_order o
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = o.tech_code)
    WHERE o.status NOT IN (15, 18)
      AND (@showAll = 'Y' OR o.deliv_date < dateadd(day, 1, convert(datetime, convert(varchar(10), getdate(), 120), 120)))
      AND (@locCode IN ('', 'All') OR o.wksp_code = @locCode)
      AND (@tecCode IN ('', 'All') OR o.tech_code = @tecCode)
    ORDER BY o.deliv_date
GO

-- ---------------------------------------------------------------------------------------------
-- Dispatch report: orders a workshop sent out with a return driver
CREATE PROCEDURE spr_ser_dispatch_report
    @driver varchar(20),
    @strLoc varchar(20),
    @strDateFrom datetime,
    @strDateTo datetime
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.mobile_slno, o.model_code, o.logistic_out_dt, o.boxno, o.ret_drv, drv.drv_name,
           o.wksp_code, wksp.loc_name AS workshop, o.loc_code_deliv, deliv.loc_name AS deliver_to
    FROM tbl_ser_order o
         INNER JOIN tbl_mst_driver drv ON (drv.drv_code = o.ret_drv)
         LEFT OUTER JOIN tbl_mst_location wksp ON (wksp.loc_code = o.wksp_code)
         LEFT OUTER JOIN tbl_mst_location deliv ON (deliv.loc_code = o.loc_code_deliv)
    WHERE (@driver IN ('', 'All') OR o.ret_drv = @driver)
      AND (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
      AND o.logistic_out_dt >= @strDateFrom AND o.logistic_out_dt < dateadd(day, 1, @strDateTo)
    ORDER BY o.logistic_out_dt
GO

-- ---------------------------------------------------------------------------------------------
-- Swap-phone reports. @strSearch is the page's condition text, appended as " and …" to the
-- query's own WHERE; it names swap (tbl_ser_swap_isu), ord (tbl_ser_order) and loc (the workshop).

CREATE PROCEDURE spr_ser_SwapHistory
    @strSearch varchar(4000) = ''
AS
    SET NOCOUNT ON
    DECLARE @sql varchar(8000)
    SET @sql = 'SELECT swap.ord_no, swap.ser_mobile_slno, swap.swap_mobile_slno, swap.swap_dt, swap.swap_reason, '
        + 'swap.remarks, ord.model_code, ord.wksp_code, loc.loc_name, swap.user_code '
        + 'FROM tbl_ser_swap_isu swap '
        + 'INNER JOIN tbl_ser_order ord ON (ord.ord_no = swap.ord_no) '
        + 'LEFT OUTER JOIN tbl_mst_location loc ON (loc.loc_code = ord.wksp_code) '
        + 'WHERE 1 = 1 ' + isnull(@strSearch, '') + ' ORDER BY swap.swap_dt'
    EXEC (@sql)
GO

-- The same with the order's net estimate (labour + workshop + spares + maintenance discount)
CREATE PROCEDURE spr_ser_SwapHistoryWithNetEstimate
    @strSearch varchar(4000) = ''
AS
    SET NOCOUNT ON
    DECLARE @sql varchar(8000)
    SET @sql = 'SELECT swap.ord_no, swap.ser_mobile_slno, swap.swap_mobile_slno, swap.swap_dt, swap.swap_reason, '
        + 'swap.remarks, ord.model_code, ord.wksp_code, loc.loc_name, swap.user_code, '
        + 'isnull(est.labour_charge, 0) + isnull(est.wksp_charge, 0) + isnull(est.total_spares_charge, 0) '
        + '+ isnull(est.maintenance_disc, 0) AS net_estimate '
        + 'FROM tbl_ser_swap_isu swap '
        + 'INNER JOIN tbl_ser_order ord ON (ord.ord_no = swap.ord_no) '
        + 'LEFT OUTER JOIN tbl_mst_location loc ON (loc.loc_code = ord.wksp_code) '
        + 'LEFT OUTER JOIN tbl_ser_ord_estimate_hdr est ON (est.ord_no = swap.ord_no) '
        + 'WHERE 1 = 1 ' + isnull(@strSearch, '') + ' ORDER BY swap.swap_dt'
    EXEC (@sql)
GO

-- Swaps per workshop and model
CREATE PROCEDURE spr_ser_SwapModelwise
    @strLoc varchar(20),
    @strDateFrom datetime,
    @strDateTo datetime,
    @strSearch varchar(4000) = '',
    @locType varchar(1) = 'W'
AS
    SET NOCOUNT ON
    DECLARE @sql varchar(8000)
    SET @sql = 'SELECT loc.loc_code, loc.loc_name, ord.model_code, COUNT(*) AS swaps '
        + 'FROM tbl_ser_swap_isu swap '
        + 'INNER JOIN tbl_ser_order ord ON (ord.ord_no = swap.ord_no) '
        + 'INNER JOIN tbl_mst_location loc ON (loc.loc_code = ord.wksp_code) '
        + 'WHERE loc.loc_type = ''' + replace(@locType, '''', '''''') + ''' '
        + 'AND swap.swap_dt >= ''' + convert(varchar(10), @strDateFrom, 120) + ''' '
        + 'AND swap.swap_dt < ''' + convert(varchar(10), dateadd(day, 1, @strDateTo), 120) + ''' '
    IF isnull(@strLoc, '') NOT IN ('', 'All')
        SET @sql = @sql + 'AND ord.wksp_code = ''' + replace(@strLoc, '''', '''''') + ''' '
    SET @sql = @sql + isnull(@strSearch, '') + ' GROUP BY loc.loc_code, loc.loc_name, ord.model_code ORDER BY loc.loc_name, ord.model_code'
    EXEC (@sql)
GO

-- ---------------------------------------------------------------------------------------------
-- Spare consumption: the parts booked on orders (tbl_ser_ord_estimate_det, qty_received)

-- Spares received on the open orders of a workshop, by technician
CREATE PROCEDURE spr_ser_tech_spares
    @strLoc varchar(20),
    @strTech varchar(20)
AS
    SET NOCOUNT ON
    SELECT o.tech_code, u.user_name AS tech_name, o.ord_no, o.model_code, det.part_code, stk.stk_desc,
           det.qty_received, det.spares_charge
    FROM tbl_ser_order o
         INNER JOIN tbl_ser_ord_estimate_det det ON (det.ord_no = o.ord_no)
         LEFT OUTER JOIN tbl_mst_stock stk ON (stk.stk_code = det.part_code)
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = o.tech_code)
    WHERE o.status NOT IN (15, 18)
      AND det.qty_received > 0
      AND (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
      AND (@strTech IN ('', 'All') OR o.tech_code = @strTech)
    ORDER BY o.tech_code, o.ord_no
GO

-- Part lines of the orders of a showroom and workshop (of type @locType), created from
-- @datefrom to @dateto (mm/dd/yyyy), of one part and order status
CREATE PROCEDURE spr_ser_rep_detailed_consumption
    @showroom varchar(20),
    @workshop varchar(20),
    @datefrom varchar(20),
    @dateto varchar(20),
    @partCode varchar(35),
    @status varchar(10),
    @locType varchar(1) = 'W'
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.trn_dt, o.status, o.billing_type, o.loc_code AS showroom, o.wksp_code AS workshop,
           wksp.loc_name, o.model_code, det.part_code, stk.stk_desc, det.qty_received, det.spares_charge,
           det.chargeable
    FROM tbl_ser_order o
         INNER JOIN tbl_ser_ord_estimate_det det ON (det.ord_no = o.ord_no)
         INNER JOIN tbl_mst_location wksp ON (wksp.loc_code = o.wksp_code)
         LEFT OUTER JOIN tbl_mst_stock stk ON (stk.stk_code = det.part_code)
    WHERE wksp.loc_type = @locType
      AND det.qty_received > 0
      AND (@showroom IN ('', 'All') OR o.loc_code = @showroom)
      AND (@workshop IN ('', 'All') OR o.wksp_code = @workshop)
      AND (isnull(@partCode, '') = '' OR det.part_code = @partCode)
      AND (isnull(@status, '') IN ('', 'All') OR o.status = convert(int, @status))
      AND o.trn_dt >= convert(datetime, @datefrom, 101)
      AND o.trn_dt < dateadd(day, 1, convert(datetime, @dateto, 101))
    ORDER BY o.ord_no, det.line_no
GO

CREATE PROCEDURE spr_ser_rep_detailed_consumption_with
    @showroom varchar(20),
    @workshop varchar(20),
    @datefrom datetime,
    @dateto datetime,
    @partCode varchar(35),
    @locType varchar(1) = 'W'
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.trn_dt, o.status, o.billing_type, o.loc_code AS showroom, o.wksp_code AS workshop,
           wksp.loc_name, o.model_code, det.part_code, stk.stk_desc, det.qty_received, det.spares_charge,
           det.chargeable
    FROM tbl_ser_order o
         INNER JOIN tbl_ser_ord_estimate_det det ON (det.ord_no = o.ord_no)
         INNER JOIN tbl_mst_location wksp ON (wksp.loc_code = o.wksp_code)
         LEFT OUTER JOIN tbl_mst_stock stk ON (stk.stk_code = det.part_code)
    WHERE wksp.loc_type = @locType
      AND det.qty_received > 0
      AND (@showroom IN ('', 'All') OR o.loc_code = @showroom)
      AND (@workshop IN ('', 'All') OR o.wksp_code = @workshop)
      AND (isnull(@partCode, '') = '' OR det.part_code = @partCode)
      AND o.trn_dt >= @datefrom AND o.trn_dt < dateadd(day, 1, @dateto)
    ORDER BY o.ord_no, det.line_no
GO

-- Quantity of each part consumed per workshop (of type @locType)
CREATE PROCEDURE spr_ser_spare_consume
    @strLoc varchar(20),
    @strDateFrom varchar(10),
    @strDateTo varchar(10),
    @locType varchar(1) = 'W'
AS
    SET NOCOUNT ON
    SELECT o.wksp_code, wksp.loc_name, det.part_code, stk.stk_desc, SUM(det.qty_received) AS qty
    FROM tbl_ser_order o
         INNER JOIN tbl_ser_ord_estimate_det det ON (det.ord_no = o.ord_no)
         INNER JOIN tbl_mst_location wksp ON (wksp.loc_code = o.wksp_code)
         LEFT OUTER JOIN tbl_mst_stock stk ON (stk.stk_code = det.part_code)
    WHERE wksp.loc_type = @locType
      AND det.qty_received > 0
      AND (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
      AND o.trn_dt >= convert(datetime, @strDateFrom, 120)
      AND o.trn_dt < dateadd(day, 1, convert(datetime, @strDateTo, 120))
    GROUP BY o.wksp_code, wksp.loc_name, det.part_code, stk.stk_desc
    ORDER BY wksp.loc_name, det.part_code
GO

-- Per part: orders it went into, quantity and charge
CREATE PROCEDURE spr_ser_spare_consume_statistics
    @strLoc varchar(20),
    @strDateFrom varchar(10),
    @strDateTo varchar(10)
AS
    SET NOCOUNT ON
    SELECT det.part_code, COUNT(DISTINCT o.ord_no) AS orders, SUM(det.qty_received) AS qty,
           SUM(det.spares_charge) AS charge
    FROM tbl_ser_order o
         INNER JOIN tbl_ser_ord_estimate_det det ON (det.ord_no = o.ord_no)
    WHERE det.qty_received > 0
      AND (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
      AND o.trn_dt >= convert(datetime, @strDateFrom, 120)
      AND o.trn_dt < dateadd(day, 1, convert(datetime, @strDateTo, 120))
    GROUP BY det.part_code
    ORDER BY det.part_code
GO

-- The same with the part's description and model
CREATE PROCEDURE spr_ser_spare_consume_statistics_updated
    @strLoc varchar(20),
    @strDateFrom varchar(10),
    @strDateTo varchar(10)
AS
    SET NOCOUNT ON
    SELECT det.part_code, stk.stk_desc, stk.model_code, COUNT(DISTINCT o.ord_no) AS orders,
           SUM(det.qty_received) AS qty, SUM(det.spares_charge) AS charge
    FROM tbl_ser_order o
         INNER JOIN tbl_ser_ord_estimate_det det ON (det.ord_no = o.ord_no)
         LEFT OUTER JOIN tbl_mst_stock stk ON (stk.stk_code = det.part_code)
    WHERE det.qty_received > 0
      AND (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
      AND o.trn_dt >= convert(datetime, @strDateFrom, 120)
      AND o.trn_dt < dateadd(day, 1, convert(datetime, @strDateTo, 120))
    GROUP BY det.part_code, stk.stk_desc, stk.model_code
    ORDER BY det.part_code
GO

-- The same for one part
CREATE PROCEDURE spr_ser_spare_consume_statistics_updated2
    @strLoc varchar(20),
    @strStkCode varchar(35),
    @strDateFrom varchar(10),
    @strDateTo varchar(10)
AS
    SET NOCOUNT ON
    SELECT det.part_code, stk.stk_desc, stk.model_code, COUNT(DISTINCT o.ord_no) AS orders,
           SUM(det.qty_received) AS qty, SUM(det.spares_charge) AS charge
    FROM tbl_ser_order o
         INNER JOIN tbl_ser_ord_estimate_det det ON (det.ord_no = o.ord_no)
         LEFT OUTER JOIN tbl_mst_stock stk ON (stk.stk_code = det.part_code)
    WHERE det.qty_received > 0
      AND det.part_code = @strStkCode
      AND (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
      AND o.trn_dt >= convert(datetime, @strDateFrom, 120)
      AND o.trn_dt < dateadd(day, 1, convert(datetime, @strDateTo, 120))
    GROUP BY det.part_code, stk.stk_desc, stk.model_code
    ORDER BY det.part_code
GO

-- Quantity of each part estimated on the orders of a location (of type @locTYpe) against its
-- stock there; the callers send the part code in @catCode too, so only @strPartCode filters
CREATE PROCEDURE spr_ser_spare_estimate_qty
    @strDateFrom varchar(10),
    @strDateTo varchar(10),
    @strloc varchar(20),
    @strPartCode varchar(35),
    @catCode varchar(20) = '',
    @locTYpe varchar(1) = 'W'
AS
    SET NOCOUNT ON
    SELECT o.wksp_code AS loc_code, wksp.loc_name, det.part_code, stk.stk_desc,
           SUM(det.qty_estimate) AS qty_estimate,
           isnull((SELECT SUM(soh.qty) FROM tbl_gen_stock_on_hand soh
                   WHERE soh.loc_code = o.wksp_code AND soh.stk_code = det.part_code), 0) AS qty_on_hand
    FROM tbl_ser_order o
         INNER JOIN tbl_ser_ord_estimate_det det ON (det.ord_no = o.ord_no)
         INNER JOIN tbl_mst_location wksp ON (wksp.loc_code = o.wksp_code)
         LEFT OUTER JOIN tbl_mst_stock stk ON (stk.stk_code = det.part_code)
    WHERE wksp.loc_type = @locTYpe
      AND (@strloc IN ('', 'All') OR o.wksp_code = @strloc)
      AND (isnull(@strPartCode, '') = '' OR det.part_code = @strPartCode)
      AND o.trn_dt >= convert(datetime, @strDateFrom, 120)
      AND o.trn_dt < dateadd(day, 1, convert(datetime, @strDateTo, 120))
    GROUP BY o.wksp_code, wksp.loc_name, det.part_code, stk.stk_desc
    ORDER BY wksp.loc_name, det.part_code
GO

-- ---------------------------------------------------------------------------------------------
-- Spare reorder planning: the parts a workshop consumed in the range, its stock of them, the
-- stock level set by the bulletin (tbl_mst_stk_level) and the quantity to order up to it
CREATE PROCEDURE spr_ser_min_qty
    @strLoc varchar(20),
    @strDateFrom varchar(10),
    @strDateTo varchar(10)
AS
    SET NOCOUNT ON
    SELECT c.part_code, c.stk_desc, c.consumed, c.on_hand, c.min_level,
           CASE WHEN c.min_level > c.on_hand THEN c.min_level - c.on_hand ELSE 0 END AS order_qty
    FROM (SELECT det.part_code, stk.stk_desc, SUM(det.qty_received) AS consumed,
                 isnull((SELECT SUM(soh.qty) FROM tbl_gen_stock_on_hand soh
                         WHERE soh.stk_code = det.part_code AND (@strLoc IN ('', 'All') OR soh.loc_code = @strLoc)), 0) AS on_hand,
                 isnull((SELECT lvl.[level] FROM tbl_mst_stk_level lvl WHERE lvl.stk_code = det.part_code), 0) AS min_level
          FROM tbl_ser_order o
               INNER JOIN tbl_ser_ord_estimate_det det ON (det.ord_no = o.ord_no)
               LEFT OUTER JOIN tbl_mst_stock stk ON (stk.stk_code = det.part_code)
          WHERE det.qty_received > 0
            AND (@strLoc IN ('', 'All') OR o.wksp_code = @strLoc)
            AND o.trn_dt >= convert(datetime, @strDateFrom, 120)
            AND o.trn_dt < dateadd(day, 1, convert(datetime, @strDateTo, 120))
          GROUP BY det.part_code, stk.stk_desc) c
    ORDER BY c.part_code
GO

-- The stock-level bulletin: sets a part's level, adding the part if it has none
CREATE PROCEDURE spr_Insert_Update_tbl_mst_stk_level
    @stk varchar(35),
    @level varchar(20)
AS
    IF EXISTS (SELECT stk_code FROM tbl_mst_stk_level WHERE stk_code = @stk)
        UPDATE tbl_mst_stk_level SET [level] = convert(int, @level) WHERE stk_code = @stk
    ELSE
        INSERT INTO tbl_mst_stk_level (stk_code, [level]) VALUES (@stk, convert(int, @level))
GO

-- ---------------------------------------------------------------------------------------------
-- Mobile lifetime: for the orders a workshop received, the phone's age in days from its warranty
-- start to the order
CREATE PROCEDURE spr_ser_ord_mobile_lifetime
    @wrk_shop varchar(20),
    @dt_fr datetime,
    @dt_to datetime,
    @locType varchar(1) = 'W'
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.mobile_slno, o.model_code, o.trn_dt, w.wty_start_dt, wksp.loc_name,
           datediff(day, w.wty_start_dt, o.trn_dt) AS lifetime_days
    FROM tbl_ser_order o
         INNER JOIN tbl_gen_warranty w ON (w.mobile_slno = o.mobile_slno)
         INNER JOIN tbl_mst_location wksp ON (wksp.loc_code = o.wksp_code)
    WHERE wksp.loc_type = @locType
      AND (@wrk_shop IN ('', 'All') OR o.wksp_code = @wrk_shop)
      AND o.trn_dt >= @dt_fr AND o.trn_dt < dateadd(day, 1, @dt_to)
    ORDER BY o.ord_no
GO

-- ---------------------------------------------------------------------------------------------
-- Equipment calibration: the workshop equipment whose calibration falls due in the range
CREATE PROCEDURE spr_ser_Callibration_report
    @wkspLoc varchar(20),
    @EqptNo varchar(30),
    @strDateFrom varchar(10),
    @strDateTo varchar(10)
AS
    SET NOCOUNT ON
    SELECT det.equip_no, hdr.equip_desc, det.equip_slno, det.equip_model_no, det.equip_brand, det.loc_code,
           loc.loc_name, det.last_calib_dt, det.calib_due_dt, det.certf, det.tool_user, det.remarks
    FROM tbl_mst_tool_equip_det det
         INNER JOIN tbl_mst_tool_equip_hdr hdr ON (hdr.equip_no = det.equip_no)
         LEFT OUTER JOIN tbl_mst_location loc ON (loc.loc_code = det.loc_code)
    WHERE (@wkspLoc IN ('', 'All') OR det.loc_code = @wkspLoc)
      AND (isnull(@EqptNo, '') = '' OR det.equip_no = @EqptNo)
      AND det.calib_due_dt >= convert(datetime, @strDateFrom, 120)
      AND det.calib_due_dt < dateadd(day, 1, convert(datetime, @strDateTo, 120))
    ORDER BY det.calib_due_dt, det.equip_no
GO

-- ---------------------------------------------------------------------------------------------
-- Call-centre customer history: the orders of a customer and/or serial; @Option 'P' keeps the
-- open ones only
CREATE PROCEDURE spr_ser_CallCenter_report
    @CustCode varchar(20),
    @SrNo varchar(30),
    @Option varchar(1) = ''
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.trn_dt, o.mobile_slno, o.model_code, o.billing_type, o.status, o.rpt_problem,
           o.deliv_date, o.logistic_out_dt, o.custm_code, c.custm_name, c.phone1, wksp.loc_name AS workshop
    FROM tbl_ser_order o
         LEFT OUTER JOIN tbl_mst_customer c ON (c.custm_code = o.custm_code)
         LEFT OUTER JOIN tbl_mst_location wksp ON (wksp.loc_code = o.wksp_code)
    WHERE (isnull(@CustCode, '') = '' OR convert(varchar(20), o.custm_code) = @CustCode)
      AND (isnull(@SrNo, '') = '' OR o.mobile_slno = @SrNo)
      AND (isnull(@Option, '') <> 'P' OR o.status NOT IN (15, 18))
    ORDER BY o.trn_dt DESC
GO

-- ---------------------------------------------------------------------------------------------
-- STS service extract: the orders workshops sent out from @from_dt to @to_dt (dd/mm/yyyy, as the
-- page gives them), with their service code, level and software versions
CREATE PROCEDURE spr_ser_get_sts
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    SET NOCOUNT ON
    SELECT o.ord_no, o.mobile_slno, o.model_code,
           (SELECT TOP 1 alloc.product_code FROM tbl_ser_order_alloc alloc WHERE alloc.ord_no = o.ord_no) AS product_code,
           o.billing_type, o.trn_dt, o.logistic_in_dt, o.logistic_out_dt, o.sympt_code1, h.ser_code, h.ser_level,
           h.sw_ver_old, h.sw_ver_new, o.wksp_code, o.tech_code
    FROM tbl_ser_order o
         INNER JOIN tbl_ser_ord_estimate_hdr h ON (h.ord_no = o.ord_no)
         INNER JOIN tbl_mst_location wksp ON (wksp.loc_code = o.wksp_code)
    WHERE wksp.loc_type = 'W'
      AND o.logistic_out_dt >= convert(datetime, @from_dt, 103)
      AND o.logistic_out_dt < dateadd(day, 1, convert(datetime, @to_dt, 103))
    ORDER BY o.ord_no
GO
