-- Views the inline SQL reads.

-- Spare parts received on service orders: one row per estimate line with a received quantity.
-- loc_name is the workshop, est_loc the location that made the estimate, cre_loc the showroom
-- that opened the order, DT the order date (clsSerReportHandler.GetSpareConsumedRep2).
CREATE VIEW dbo.spare_consumption_view AS
SELECT wksp.loc_name, o.model_code, det.part_code, part.stk_desc, part.stk_code,
       det.loc_code AS est_loc, o.loc_code AS cre_loc, part.sel_price, det.billing_type,
       det.qty_received AS qty, o.trn_dt AS DT
FROM tbl_ser_ord_estimate_det det
INNER JOIN tbl_ser_order o ON o.ord_no = det.ord_no
INNER JOIN tbl_mst_stock part ON part.stk_code = det.part_code
INNER JOIN tbl_mst_location wksp ON wksp.loc_code = o.wksp_code
WHERE det.qty_received > 0
GO

-- Spare-part consumption per stock code over the last two calendar months, stock on hand and the
-- quantity to order (eval) for spare-part stock codes (clsSerReportHandler.GetEstimateOrder).
CREATE VIEW dbo.View_Get_Final_Eval AS
SELECT c.stk_code, c.lastMonth, c.lastLastMonth,
       CASE WHEN c.lastMonth > c.lastLastMonth THEN c.lastMonth ELSE c.lastLastMonth END AS [MAX],
       (c.lastMonth + c.lastLastMonth) / 2 AS [AVG],
       c.disconected,
       c.lastMonth + c.lastLastMonth AS total,
       c.HOT,
       CASE WHEN c.HOT > 0 AND c.onHand < c.HOT THEN 'Y' ELSE 'N' END AS HOTShortage,
       CASE WHEN c.lastMonth > 0 AND c.lastLastMonth > 0 THEN 'Y' ELSE 'N' END AS Both,
       CASE WHEN c.disconected = 'Y' THEN 0
            WHEN (CASE WHEN c.lastMonth > c.lastLastMonth THEN c.lastMonth ELSE c.lastLastMonth END) > c.HOT
                 THEN (CASE WHEN c.lastMonth > c.lastLastMonth THEN c.lastMonth ELSE c.lastLastMonth END)
            ELSE c.HOT END AS eval,
       c.onHand
FROM (
    SELECT s.stk_code,
           ISNULL((SELECT SUM(d.qty_received) FROM tbl_ser_ord_estimate_det d
                   INNER JOIN tbl_ser_order o ON o.ord_no = d.ord_no
                   WHERE d.part_code = s.stk_code AND DATEDIFF(month, o.trn_dt, getdate()) = 1), 0) AS lastMonth,
           ISNULL((SELECT SUM(d.qty_received) FROM tbl_ser_ord_estimate_det d
                   INNER JOIN tbl_ser_order o ON o.ord_no = d.ord_no
                   WHERE d.part_code = s.stk_code AND DATEDIFF(month, o.trn_dt, getdate()) = 2), 0) AS lastLastMonth,
           CASE WHEN s.active = 'Y' THEN 'N' ELSE 'Y' END AS disconected,
           ISNULL((SELECT MAX(l.[level]) FROM tbl_mst_stk_level l WHERE l.stk_code = s.stk_code), 0) AS HOT,
           ISNULL((SELECT SUM(h.qty) FROM tbl_gen_stock_on_hand h WHERE h.stk_code = s.stk_code), 0) AS onHand
    FROM tbl_mst_stock s
    WHERE s.cat_code = '02'
) c
GO

-- The technician score arguments stored per sahli code (clsShowroomReportHandler.GetCommission).
CREATE VIEW dbo.view_Get_Args_For_user_bySahliCode AS
SELECT a.sahli_code, a.args, a.manual, a.reason
FROM tbl_mst_args_user a
GO

-- This month's sales commission per sahli code, from the sales of the month
-- (GetCommission copies these rows into tbl_mst_commission_history).
CREATE VIEW dbo.view_Calc_Commission AS
SELECT u.sahli_code, u.user_name,
       SUM(ISNULL(h.total_final_price, 0)) AS net,
       SUM(ISNULL(h.total_price, 0)) AS grand_total,
       u.user_type AS type,
       'N' AS manual
FROM tbl_mst_user u
INNER JOIN tbl_sal_invoice_hdr h ON h.user_code = u.user_code
WHERE DATEDIFF(month, h.trn_dt, getdate()) = 0
GROUP BY u.sahli_code, u.user_name, u.user_type
GO

-- This month's commission history rows with the previous month's net commission and the
-- deduction (grand - net).
CREATE VIEW dbo.view_gen_rep_commission AS
SELECT h.sahli_code, h.user_name, h.net_comm,
       ISNULL((SELECT SUM(p.net_comm) FROM tbl_mst_commission_history p
               WHERE p.sahli_code = h.sahli_code AND DATEDIFF(month, p.created_dt, h.created_dt) = 1), 0) AS prev,
       ISNULL(h.grand_comm, 0) - ISNULL(h.net_comm, 0) AS less,
       ISNULL((SELECT MAX(a.args) FROM tbl_mst_args_user a WHERE a.sahli_code = h.sahli_code), 1) AS noOfDays,
       h.grand_comm AS [current]
FROM tbl_mst_commission_history h
WHERE DATEDIFF(month, h.created_dt, getdate()) = 0
GO

-- Result of the interim distribution study: the quantity each location gets per stock code.
CREATE VIEW dbo.View_InterimStudy_Result_history AS
SELECT d.stk_code, d.disLoc_code AS loc_code, d.srcLoc_code, d.qty
FROM tbl_mst_Distribution_stk_between_loc_by_Child d
GO

-- Locations that send stock in the distribution study, per stock code.
CREATE VIEW dbo.View_sender AS
SELECT d.srcLoc_code AS loc_code, l.loc_name, d.stk_code, SUM(d.qty) AS qty
FROM tbl_mst_Distribution_stk_between_loc_by_Child d
INNER JOIN tbl_mst_location l ON l.loc_code = d.srcLoc_code
GROUP BY d.srcLoc_code, l.loc_name, d.stk_code
GO

-- Stock codes whose total stock on hand is below their stock level: what to buy.
CREATE VIEW dbo.View_Buy AS
SELECT s.stk_code, s.stk_desc, lv.[level],
       ISNULL((SELECT SUM(h.qty) FROM tbl_gen_stock_on_hand h WHERE h.stk_code = s.stk_code), 0) AS onHand,
       lv.[level] - ISNULL((SELECT SUM(h.qty) FROM tbl_gen_stock_on_hand h WHERE h.stk_code = s.stk_code), 0) AS qty
FROM tbl_mst_stock s
INNER JOIN tbl_mst_stk_level lv ON lv.stk_code = s.stk_code
WHERE lv.[level] > ISNULL((SELECT SUM(h.qty) FROM tbl_gen_stock_on_hand h WHERE h.stk_code = s.stk_code), 0)
GO

-- This month's showroom sales per user, with the user-type commission percentage
-- (tbl_mst_ranges type 'ShUserTypeComm', as getShowroomUserCommPerc reads it).
CREATE VIEW dbo.view_Calc_Comm_foreach_user AS
SELECT h.loc_code, l.loc_name, u.user_code, u.user_name, u.user_type,
       SUM(ISNULL(h.total_final_price, 0)) AS sales,
       ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r
               WHERE r.type_code = 'ShUserTypeComm' AND r.description = u.user_type), 0) AS comm_perc,
       SUM(ISNULL(h.total_final_price, 0))
         * ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r
                   WHERE r.type_code = 'ShUserTypeComm' AND r.description = u.user_type), 0) / 100 AS comm_value
FROM tbl_sal_invoice_hdr h
INNER JOIN tbl_mst_user u ON u.user_code = h.user_code
INNER JOIN tbl_mst_location l ON l.loc_code = h.loc_code
WHERE l.loc_type = 'S' AND DATEDIFF(month, h.trn_dt, getdate()) = 0
GROUP BY h.loc_code, l.loc_name, u.user_code, u.user_name, u.user_type
GO

-- Totals of view_Calc_Comm_foreach_user per showroom.
CREATE VIEW dbo.view_Calc_Comm_foreach_user_total AS
SELECT c.loc_code, c.loc_name, COUNT(c.user_code) AS user_count, SUM(c.sales) AS sales, SUM(c.comm_value) AS comm_value
FROM view_Calc_Comm_foreach_user c
GROUP BY c.loc_code, c.loc_name
GO

-- The same per-user figures for the previous month (the month being approved).
CREATE VIEW dbo.view_Calc_Comm_foreach_userApp AS
SELECT h.loc_code, l.loc_name, u.user_code, u.user_name, u.user_type,
       SUM(ISNULL(h.total_final_price, 0)) AS sales,
       ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r
               WHERE r.type_code = 'ShUserTypeComm' AND r.description = u.user_type), 0) AS comm_perc,
       SUM(ISNULL(h.total_final_price, 0))
         * ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r
                   WHERE r.type_code = 'ShUserTypeComm' AND r.description = u.user_type), 0) / 100 AS comm_value
FROM tbl_sal_invoice_hdr h
INNER JOIN tbl_mst_user u ON u.user_code = h.user_code
INNER JOIN tbl_mst_location l ON l.loc_code = h.loc_code
WHERE l.loc_type = 'S' AND DATEDIFF(month, h.trn_dt, getdate()) = 1
GROUP BY h.loc_code, l.loc_name, u.user_code, u.user_name, u.user_type
GO

-- Totals of view_Calc_Comm_foreach_userApp per showroom.
CREATE VIEW dbo.view_Calc_Comm_foreach_user_totalApp AS
SELECT c.loc_code, c.loc_name, COUNT(c.user_code) AS user_count, SUM(c.sales) AS sales, SUM(c.comm_value) AS comm_value
FROM view_Calc_Comm_foreach_userApp c
GROUP BY c.loc_code, c.loc_name
GO
