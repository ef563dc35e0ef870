-- Warehouse, zone, sales and commission reports (clsWHSHandler, clsZoneReportHandler, the
-- commission pages of clsUserMasterHandler).
-- A sales line is worth price * qty - disc; a return is worth rev_amt. Mobiles are category '02'.
-- Lists of codes come either as one bare code or as a quoted list ('A','B'); a row matches when its
-- code equals the value or stands quoted in it.
-- Commission rates live in tbl_mst_ranges: the row of a type_code whose range1..range2 holds the
-- achieved figure gives given_value (a percentage of a sales value, an amount for a count).

-- Work table of the service commission: one row per kind, user and location, filled by the
-- spr_mst_commission_maintenance_Fill… procedures and read by the report procedures.
-- comm_kind is CARE, CARE_WTY, TECH, TECH_WTY, MGR or MGR_WTY.
CREATE TABLE tbl_mst_commission_maintenance (
    comm_kind varchar(10) NOT NULL,
    user_code varchar(20) NULL,
    loc_code varchar(20) NULL,
    from_dt datetime NULL,
    to_dt datetime NULL,
    inv_count int NULL,
    labour decimal(18,3) NULL,
    comm_value decimal(18,3) NULL
)
GO

-- Stock aging --------------------------------------------------------------------------------

-- Serial-numbered items in stock ('SL') at the location(s) @loc_code that came in at least
-- @land_days days ago, oldest first; @catCode is '0' (every category), one code or a quoted list;
-- @brandCode '0' (every brand) or a brand code (clsWHSHandler.getAgingRep, getAgingRep2008)
CREATE PROCEDURE spr_shw_aging_rep
    @loc_code varchar(500),
    @land_days varchar(10),
    @catCode varchar(500) = '0',
    @brandCode varchar(20) = '0'
AS
    SET NOCOUNT ON
    SELECT l.loc_name, w.mobile_slno, RTRIM(w.stk_code) AS stk_code, RTRIM(w.model_code) AS model_code,
           DATEDIFF(day, w.created_dt, GETDATE()) AS day_diff
    FROM tbl_gen_warranty w
         INNER JOIN tbl_mst_stock s ON (s.stk_code = w.stk_code)
         INNER JOIN tbl_mst_location l ON (l.loc_code = w.loc_code)
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = w.model_code)
    WHERE (w.loc_code = @loc_code OR CHARINDEX('''' + w.loc_code + '''', @loc_code) > 0)
      AND w.mobile_type = 'SL'
      AND DATEDIFF(day, w.created_dt, GETDATE()) >= CONVERT(int, @land_days)
      AND (ISNULL(@catCode, '0') = '0' OR s.cat_code = @catCode OR CHARINDEX('''' + s.cat_code + '''', @catCode) > 0)
      AND (ISNULL(@brandCode, '0') = '0' OR m.brand_code = @brandCode)
    ORDER BY day_diff DESC, w.mobile_slno
GO

-- Location sales -----------------------------------------------------------------------------

-- Quantity and value sold per location and model from @from_date to @to_date ('yyyy/mm/dd') in the
-- locations @strlocCodes and categories @catCode; @brand_code 'ALL', '0' or '' is every brand
-- (clsWHSHandler.LoadSalesModelWise)
CREATE PROCEDURE spr_Get_Loacations_Sales_ModelWise
    @strlocCodes varchar(2000),
    @from_date varchar(20),
    @to_date varchar(20),
    @catCode varchar(500),
    @brand_code varchar(20) = 'ALL'
AS
    SET NOCOUNT ON
    SELECT h.loc_code, l.loc_name, d.model_code, m.model_desc,
           SUM(d.qty) AS qty, SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS total
    FROM tbl_sal_invoice_det d
         INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = d.model_code)
    WHERE (h.loc_code = @strlocCodes OR CHARINDEX('''' + h.loc_code + '''', @strlocCodes) > 0)
      AND CONVERT(varchar(10), h.trn_dt, 111) BETWEEN @from_date AND @to_date
      AND (d.cat_code = @catCode OR CHARINDEX('''' + d.cat_code + '''', @catCode) > 0)
      AND (ISNULL(@brand_code, '') IN ('', '0', 'ALL') OR m.brand_code = @brand_code)
    GROUP BY h.loc_code, l.loc_name, d.model_code, m.model_desc
    ORDER BY h.loc_code, d.model_code
GO

-- Sales lines given a discount from @from_date to @to_date ('yyyy/mm/dd') in the locations
-- @strLocCodes; @CatCode, when given, limits them to its categories
-- (clsWHSHandler.LoadSalesDiscRpt)
CREATE PROCEDURE spr_Get_Location_SalesDisc_rpt
    @strLocCodes varchar(2000),
    @from_date varchar(20),
    @to_date varchar(20),
    @CatCode varchar(500) = NULL
AS
    SET NOCOUNT ON
    SELECT h.loc_code, l.loc_name, h.inv_no, h.trn_dt, d.stk_code, d.cat_code, d.qty, d.price, d.disc
    FROM tbl_sal_invoice_det d
         INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE (h.loc_code = @strLocCodes OR CHARINDEX('''' + h.loc_code + '''', @strLocCodes) > 0)
      AND CONVERT(varchar(10), h.trn_dt, 111) BETWEEN @from_date AND @to_date
      AND ISNULL(d.disc, 0) > 0
      AND (@CatCode IS NULL OR d.cat_code = @CatCode OR CHARINDEX('''' + d.cat_code + '''', @CatCode) > 0)
    ORDER BY h.loc_code, h.inv_no, d.line_no
GO

-- The same for the lines an offer saved money on (offer_save) (clsWHSHandler.LoadOfferDiscRpt)
CREATE PROCEDURE spr_Get_Location_OfferDisc_rpt
    @strLocCodes varchar(2000),
    @from_date varchar(20),
    @to_date varchar(20),
    @CatCode varchar(500) = NULL
AS
    SET NOCOUNT ON
    SELECT h.loc_code, l.loc_name, h.inv_no, h.trn_dt, h.offer_no, d.stk_code, d.cat_code, d.qty, d.price, d.offer_save
    FROM tbl_sal_invoice_det d
         INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
         INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE (h.loc_code = @strLocCodes OR CHARINDEX('''' + h.loc_code + '''', @strLocCodes) > 0)
      AND CONVERT(varchar(10), h.trn_dt, 111) BETWEEN @from_date AND @to_date
      AND ISNULL(d.offer_save, 0) > 0
      AND (@CatCode IS NULL OR d.cat_code = @CatCode OR CHARINDEX('''' + d.cat_code + '''', @CatCode) > 0)
    ORDER BY h.loc_code, h.inv_no, d.line_no
GO

-- Zone reports -------------------------------------------------------------------------------

-- Quantity and value sold per model from @from_date to @to_date ('yyyy/mm/dd') to the customers of
-- a zone: @zone_type is one of web.config's zone values (CLUSTER, BRANCH, PROVINCE, REGION,
-- SALESREP) and @zone_code its code; @salesRep, when given, keeps the regions of that sales rep
-- (clsZoneReportHandler.LoadModelWiseSalesRpt)
CREATE PROCEDURE spr_Get_Zone_ModelWiseSales_rpt
    @zone_type varchar(20),
    @zone_code varchar(20),
    @from_date varchar(20),
    @to_date varchar(20),
    @salesRep varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT d.model_code, m.model_desc, SUM(d.qty) AS qty, SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS total
    FROM tbl_sal_invoice_det d
         INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
         INNER JOIN tbl_mst_customer c ON (c.custm_code = h.custm_code)
         INNER JOIN tbl_mst_region r ON (r.region_code = c.region_code)
         LEFT OUTER JOIN tbl_mst_province p ON (p.province_code = r.province_code)
         LEFT OUTER JOIN tbl_mst_branch b ON (b.branch_code = p.branch_code)
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = d.model_code)
    WHERE CONVERT(varchar(10), h.trn_dt, 111) BETWEEN @from_date AND @to_date
      AND ((@zone_type = 'CLUSTER' AND b.cluster_code = @zone_code)
           OR (@zone_type = 'BRANCH' AND p.branch_code = @zone_code)
           OR (@zone_type = 'PROVINCE' AND r.province_code = @zone_code)
           OR (@zone_type = 'REGION' AND r.region_code = @zone_code)
           OR (@zone_type = 'SALESREP' AND r.salesrep_code = @zone_code))
      AND (ISNULL(@salesRep, '') = '' OR r.salesrep_code = @salesRep)
    GROUP BY d.model_code, m.model_desc
    ORDER BY d.model_code
GO

-- The same for one brand and category; 'ALL', '0' or '' is every brand or category
-- (clsZoneReportHandler.LoadModelWiseSalesRptAcer)
CREATE PROCEDURE spr_Get_Zone_ModelWiseSales_rpt_acer
    @zone_type varchar(20),
    @zone_code varchar(20),
    @from_date varchar(20),
    @to_date varchar(20),
    @salesRep varchar(20) = NULL,
    @brand_code varchar(20) = NULL,
    @cat_code varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT d.model_code, m.model_desc, SUM(d.qty) AS qty, SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS total
    FROM tbl_sal_invoice_det d
         INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
         INNER JOIN tbl_mst_customer c ON (c.custm_code = h.custm_code)
         INNER JOIN tbl_mst_region r ON (r.region_code = c.region_code)
         LEFT OUTER JOIN tbl_mst_province p ON (p.province_code = r.province_code)
         LEFT OUTER JOIN tbl_mst_branch b ON (b.branch_code = p.branch_code)
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = d.model_code)
    WHERE CONVERT(varchar(10), h.trn_dt, 111) BETWEEN @from_date AND @to_date
      AND ((@zone_type = 'CLUSTER' AND b.cluster_code = @zone_code)
           OR (@zone_type = 'BRANCH' AND p.branch_code = @zone_code)
           OR (@zone_type = 'PROVINCE' AND r.province_code = @zone_code)
           OR (@zone_type = 'REGION' AND r.region_code = @zone_code)
           OR (@zone_type = 'SALESREP' AND r.salesrep_code = @zone_code))
      AND (ISNULL(@salesRep, '') = '' OR r.salesrep_code = @salesRep)
      AND (ISNULL(@brand_code, '') IN ('', '0', 'ALL') OR m.brand_code = @brand_code)
      AND (ISNULL(@cat_code, '') IN ('', '0', 'ALL') OR d.cat_code = @cat_code)
    GROUP BY d.model_code, m.model_desc
    ORDER BY d.model_code
GO

-- Quantity and value sold per region of sales rep @salesrep_code and model, from @from_date to
-- @to_date, whole days (clsZoneReportHandler.LoadSalesRepZonesModelWiseSalesRpt)
CREATE PROCEDURE spr_Get_SalesRepZones_ModelWiseSales_rpt
    @salesrep_code varchar(20),
    @from_date datetime,
    @to_date datetime
AS
    SET NOCOUNT ON
    SELECT r.region_code, r.region_name, d.model_code, m.model_desc,
           SUM(d.qty) AS qty, SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS total
    FROM tbl_sal_invoice_det d
         INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
         INNER JOIN tbl_mst_customer c ON (c.custm_code = h.custm_code)
         INNER JOIN tbl_mst_region r ON (r.region_code = c.region_code)
         LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = d.model_code)
    WHERE r.salesrep_code = @salesrep_code
      AND DATEDIFF(day, @from_date, h.trn_dt) >= 0 AND DATEDIFF(day, h.trn_dt, @to_date) >= 0
    GROUP BY r.region_code, r.region_name, d.model_code, m.model_desc
    ORDER BY r.region_code, d.model_code
GO

-- Spread of the sales of rep @salesrep_code over his regions from @from_date to @to_date (whole
-- days): customers, buying customers, quantity and value per region
-- (clsZoneReportHandler.LoadSalesRepTotSpreadRpt)
CREATE PROCEDURE spr_shw_tot_spread_rpt
    @salesrep_code varchar(20),
    @from_date datetime,
    @to_date datetime
AS
    SET NOCOUNT ON
    SELECT r.region_code, r.region_name,
           (SELECT COUNT(*) FROM tbl_mst_customer c WHERE c.region_code = r.region_code) AS customers,
           COUNT(DISTINCT s.custm_code) AS buying_customers,
           ISNULL(SUM(s.qty), 0) AS qty, ISNULL(SUM(s.total), 0) AS total
    FROM tbl_mst_region r
         LEFT OUTER JOIN (SELECT c.region_code, h.custm_code, d.qty, d.price * d.qty - ISNULL(d.disc, 0) AS total
                          FROM tbl_sal_invoice_det d
                               INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
                               INNER JOIN tbl_mst_customer c ON (c.custm_code = h.custm_code)
                          WHERE DATEDIFF(day, @from_date, h.trn_dt) >= 0 AND DATEDIFF(day, h.trn_dt, @to_date) >= 0) s
         ON (s.region_code = r.region_code)
    WHERE r.salesrep_code = @salesrep_code
    GROUP BY r.region_code, r.region_name
    ORDER BY r.region_code
GO

-- The same for the region(s) @regionStrSearch (one code or a quoted list)
-- (clsZoneReportHandler.LoadRegionTotSpreadRpt)
CREATE PROCEDURE spr_shw_tot_spread_region_rpt
    @regionStrSearch varchar(2000),
    @from_date datetime,
    @to_date datetime
AS
    SET NOCOUNT ON
    SELECT r.region_code, r.region_name,
           (SELECT COUNT(*) FROM tbl_mst_customer c WHERE c.region_code = r.region_code) AS customers,
           COUNT(DISTINCT s.custm_code) AS buying_customers,
           ISNULL(SUM(s.qty), 0) AS qty, ISNULL(SUM(s.total), 0) AS total
    FROM tbl_mst_region r
         LEFT OUTER JOIN (SELECT c.region_code, h.custm_code, d.qty, d.price * d.qty - ISNULL(d.disc, 0) AS total
                          FROM tbl_sal_invoice_det d
                               INNER JOIN tbl_sal_invoice_hdr h ON (h.inv_no = d.inv_no)
                               INNER JOIN tbl_mst_customer c ON (c.custm_code = h.custm_code)
                          WHERE DATEDIFF(day, @from_date, h.trn_dt) >= 0 AND DATEDIFF(day, h.trn_dt, @to_date) >= 0) s
         ON (s.region_code = r.region_code)
    WHERE r.region_code = @regionStrSearch OR CHARINDEX('''' + r.region_code + '''', @regionStrSearch) > 0
    GROUP BY r.region_code, r.region_name
    ORDER BY r.region_code
GO

-- Customer sales -----------------------------------------------------------------------------

-- Invoices from @strDateFrom to @strDateTo ('yyyy/mm/dd') of the customer @custm_code or, when it
-- is empty, of the customers with phone @phone_num (clsZoneReportHandler.LoadCusomerSalesRep)
CREATE PROCEDURE spr_shw_custm_sales_rep
    @custm_code varchar(20),
    @phone_num varchar(100),
    @strDateFrom varchar(20),
    @strDateTo varchar(20)
AS
    SET NOCOUNT ON
    SELECT h.inv_no, h.trn_dt, h.loc_code, l.loc_name, c.custm_code, c.custm_name,
           SUM(d.qty) AS qty, SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS total
    FROM tbl_sal_invoice_hdr h
         INNER JOIN tbl_mst_customer c ON (c.custm_code = h.custm_code)
         INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE ((ISNULL(@custm_code, '') <> '' AND CONVERT(varchar(20), c.custm_code) = @custm_code)
           OR (ISNULL(@custm_code, '') = '' AND (c.phone1 = @phone_num OR c.phone2 = @phone_num)))
      AND CONVERT(varchar(10), h.trn_dt, 111) BETWEEN @strDateFrom AND @strDateTo
    GROUP BY h.inv_no, h.trn_dt, h.loc_code, l.loc_name, c.custm_code, c.custm_name
    ORDER BY h.trn_dt, h.inv_no
GO

-- Their invoice lines, in category @category ('ALL', '0' or '' is every category)
-- (clsZoneReportHandler.LoadCusomerSalesDetRep)
CREATE PROCEDURE spr_shw_custm_sales_details
    @custm_code varchar(20),
    @phone_num varchar(100),
    @strDateFrom varchar(20),
    @strDateTo varchar(20),
    @category varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT h.inv_no, h.trn_dt, h.loc_code, d.cat_code, d.stk_code, s.stk_desc, d.qty, d.price, d.disc,
           d.price * d.qty - ISNULL(d.disc, 0) AS total
    FROM tbl_sal_invoice_hdr h
         INNER JOIN tbl_mst_customer c ON (c.custm_code = h.custm_code)
         INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
         LEFT OUTER JOIN tbl_mst_stock s ON (s.stk_code = d.stk_code)
    WHERE ((ISNULL(@custm_code, '') <> '' AND CONVERT(varchar(20), c.custm_code) = @custm_code)
           OR (ISNULL(@custm_code, '') = '' AND (c.phone1 = @phone_num OR c.phone2 = @phone_num)))
      AND CONVERT(varchar(10), h.trn_dt, 111) BETWEEN @strDateFrom AND @strDateTo
      AND (ISNULL(@category, '') IN ('', '0', 'ALL') OR d.cat_code = @category)
    ORDER BY h.trn_dt, h.inv_no, d.line_no
GO

-- Field-sales salesmen commission ------------------------------------------------------------

-- What each salesman achieved from @from_dt to @to_dt (page text, dd/mm/yyyy, whole days) and the
-- commission it earns under the ranges of type @kind. @measure is
--   sales     value of his invoice lines in the category named by the ranges' description;
--             the commission is given_value percent of it
--   coverage  customers who bought that category from him
--   newcust   the same, counting only customers registered in the period
--   visits    his visits (tbl_sal_visit)
--   timing    the days he made visits
-- and for those the commission is given_value. Only salesmen with something achieved are listed.
-- The spr_sal_… procedures below run it with their own kind and measure.
CREATE PROCEDURE spr_sal_salesmen_commission
    @kind varchar(30),
    @measure varchar(10),
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    SET NOCOUNT ON
    DECLARE @cat varchar(20)
    DECLARE @from datetime
    DECLARE @to datetime
    SELECT @cat = MAX(description) FROM tbl_mst_ranges WHERE type_code = @kind
    SET @from = CONVERT(datetime, @from_dt, 103)
    SET @to = DATEADD(day, 1, CONVERT(datetime, @to_dt, 103))
    SELECT u.user_code, u.user_name, a.achieved,
           CASE WHEN @measure = 'sales' THEN a.achieved * ISNULL(r.given_value, 0) / 100
                ELSE ISNULL(r.given_value, 0) END AS commission
    FROM (SELECT h.user_code,
                 CASE WHEN @measure = 'sales' THEN SUM(d.price * d.qty - ISNULL(d.disc, 0))
                      ELSE COUNT(DISTINCT h.custm_code) END AS achieved
          FROM tbl_sal_invoice_hdr h
               INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
               LEFT OUTER JOIN tbl_mst_customer c ON (c.custm_code = h.custm_code)
          WHERE @measure IN ('sales', 'coverage', 'newcust')
            AND h.trn_dt >= @from AND h.trn_dt < @to
            AND d.cat_code = @cat
            AND (@measure <> 'newcust' OR (c.reg_dt >= @from AND c.reg_dt < @to))
          GROUP BY h.user_code
          UNION ALL
          SELECT v.user_code,
                 CASE WHEN @measure = 'visits' THEN COUNT(*)
                      ELSE COUNT(DISTINCT CONVERT(varchar(10), v.visit_dt, 111)) END
          FROM tbl_sal_visit v
          WHERE @measure IN ('visits', 'timing')
            AND v.visit_dt >= @from AND v.visit_dt < @to
          GROUP BY v.user_code) a
         INNER JOIN tbl_mst_user u ON (u.user_code = a.user_code)
         LEFT OUTER JOIN tbl_mst_ranges r ON (r.type_code = @kind AND a.achieved BETWEEN r.range1 AND r.range2)
    ORDER BY u.user_code
GO

-- Mobile sales, coverage, visits and timing (clsUserMasterHandler.GetSalesmenMobile…Commission)
CREATE PROCEDURE spr_sal_mobile_salesmen_sales_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'mobile_sales', 'sales', @from_dt, @to_dt
GO
CREATE PROCEDURE spr_sal_mobile_salesmen_coverage_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'mobile_coverage', 'coverage', @from_dt, @to_dt
GO
CREATE PROCEDURE spr_sal_mobile_salesmen_visits_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'mobile_visits', 'visits', @from_dt, @to_dt
GO
CREATE PROCEDURE spr_sal_mobile_salesmen_timing_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'mobile_timing', 'timing', @from_dt, @to_dt
GO

-- Accessories (clsUserMasterHandler.GetSalesmenAcc…Commission)
CREATE PROCEDURE spr_sal_acc_salesmen_sales_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'acc_sales', 'sales', @from_dt, @to_dt
GO
CREATE PROCEDURE spr_sal_acc_salesmen_timing_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'acc_timing', 'timing', @from_dt, @to_dt
GO
CREATE PROCEDURE spr_sal_acc_salesmen_coverage_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'acc_coverage', 'coverage', @from_dt, @to_dt
GO
CREATE PROCEDURE spr_sal_acc_salesmen_visits_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'acc_visits', 'visits', @from_dt, @to_dt
GO

-- PC accessories (clsUserMasterHandler.GetSalesmenPCAcc…Commission)
CREATE PROCEDURE spr_sal_pcacc_salesmen_sales_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'pcacc_sales', 'sales', @from_dt, @to_dt
GO
CREATE PROCEDURE spr_sal_pcacc_salesmen_timing_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'pcacc_timing', 'timing', @from_dt, @to_dt
GO
CREATE PROCEDURE spr_sal_pcacc_salesmen_coverage_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'pcacc_coverage', 'coverage', @from_dt, @to_dt
GO
CREATE PROCEDURE spr_sal_pcacc_salesmen_visits_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'pcacc_visits', 'visits', @from_dt, @to_dt
GO
CREATE PROCEDURE spr_sal_pcacc_salesmen_new_customers_commission
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    EXEC spr_sal_salesmen_commission 'pcacc_new_customers', 'newcust', @from_dt, @to_dt
GO

-- Showroom salesmen commission ---------------------------------------------------------------

-- Mobile ('02') sales of each showroom salesman of type @user_type (only @user_code when given)
-- from @fromDate to @toDate (mm/dd/yyyy, whole days), and his commission: the percentage the
-- ranges of type 'ShUserTypeComm' give his user type (clsUserMasterHandler.salesmenCommission)
CREATE PROCEDURE spr_mst_commission_salesmen
    @fromDate varchar(20),
    @toDate varchar(20),
    @user_code varchar(20) = NULL,
    @user_type varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT u.user_code, u.user_name, u.user_type, SUM(d.qty) AS qty,
           SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS sales,
           ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r WHERE r.type_code = 'ShUserTypeComm' AND r.description = u.user_type), 0) AS comm_perc,
           SUM(d.price * d.qty - ISNULL(d.disc, 0)) * ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r WHERE r.type_code = 'ShUserTypeComm' AND r.description = u.user_type), 0) / 100 AS comm_value
    FROM tbl_sal_invoice_hdr h
         INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
         INNER JOIN tbl_mst_user u ON (u.user_code = h.user_code)
    WHERE d.cat_code = '02'
      AND h.trn_dt >= CONVERT(datetime, @fromDate, 101) AND h.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate, 101))
      AND (ISNULL(@user_code, '') = '' OR u.user_code = @user_code)
      AND (ISNULL(@user_type, '') = '' OR u.user_type = @user_type)
    GROUP BY u.user_code, u.user_name, u.user_type
    ORDER BY u.user_code
GO

-- The same on net mobile sales: the salesman's returns of the period are taken off
-- (clsUserMasterHandler.salesmenCommissionnNew)
CREATE PROCEDURE spr_mst_commission_salesmenNew
    @fromDate varchar(20),
    @toDate varchar(20),
    @user_code varchar(20) = NULL,
    @user_type varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT u.user_code, u.user_name, u.user_type, SUM(t.qty) AS qty, SUM(t.total) AS sales,
           ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r WHERE r.type_code = 'ShUserTypeComm' AND r.description = u.user_type), 0) AS comm_perc,
           SUM(t.total) * ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r WHERE r.type_code = 'ShUserTypeComm' AND r.description = u.user_type), 0) / 100 AS comm_value
    FROM (SELECT h.user_code, d.qty, d.price * d.qty - ISNULL(d.disc, 0) AS total
          FROM tbl_sal_invoice_hdr h INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
          WHERE d.cat_code = '02'
            AND h.trn_dt >= CONVERT(datetime, @fromDate, 101) AND h.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate, 101))
          UNION ALL
          SELECT rh.user_code, -rd.inv_qty, -rd.rev_amt
          FROM tbl_sal_return_hdr rh INNER JOIN tbl_sal_return_det rd ON (rd.ret_no = rh.ret_no)
          WHERE rd.cat_code = '02'
            AND rh.trn_dt >= CONVERT(datetime, @fromDate, 101) AND rh.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate, 101))) t
         INNER JOIN tbl_mst_user u ON (u.user_code = t.user_code)
    WHERE (ISNULL(@user_code, '') = '' OR u.user_code = @user_code)
      AND (ISNULL(@user_type, '') = '' OR u.user_type = @user_type)
    GROUP BY u.user_code, u.user_name, u.user_type
    ORDER BY u.user_code
GO

-- The same as spr_mst_commission_salesmen for accessories (every category but '02')
-- (clsUserMasterHandler.salesmenCommissionAcc)
CREATE PROCEDURE spr_mst_commission_salesmen_acc
    @fromDate varchar(20),
    @toDate varchar(20),
    @user_code varchar(20) = NULL,
    @user_type varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT u.user_code, u.user_name, u.user_type, SUM(d.qty) AS qty,
           SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS sales,
           ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r WHERE r.type_code = 'ShUserTypeComm' AND r.description = u.user_type), 0) AS comm_perc,
           SUM(d.price * d.qty - ISNULL(d.disc, 0)) * ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r WHERE r.type_code = 'ShUserTypeComm' AND r.description = u.user_type), 0) / 100 AS comm_value
    FROM tbl_sal_invoice_hdr h
         INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
         INNER JOIN tbl_mst_user u ON (u.user_code = h.user_code)
    WHERE d.cat_code <> '02'
      AND h.trn_dt >= CONVERT(datetime, @fromDate, 101) AND h.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate, 101))
      AND (ISNULL(@user_code, '') = '' OR u.user_code = @user_code)
      AND (ISNULL(@user_type, '') = '' OR u.user_type = @user_type)
    GROUP BY u.user_code, u.user_name, u.user_type
    ORDER BY u.user_code
GO

-- Service commission -------------------------------------------------------------------------

-- Fill: the service invoices made from @fromDate to @toDate (whole days) go into
-- tbl_mst_commission_maintenance per person and location, replacing the rows of that kind. Paid
-- orders earn the person given_value percent of the labour charge (ranges of type 'SerComm' and
-- the kind: SerCommCare, SerCommTech, SerCommMgr); warranty orders (billing_type 'W') earn
-- given_value per invoice (SerCommCareWty, SerCommTechWty, SerCommMgrWty). The person is the user
-- who made the invoice (care), the technician of the order (tech) or the manager of the location
-- (mgr). The callers count the rows affected (clsUserMasterHandler.careCommissionNew,
-- careCommissionWarrantyNew, techCommissionNew, techCommissionWarrantyNew, mgrCommissionNew,
-- mgrCommissionWarrantyNew).
CREATE PROCEDURE spr_mst_commission_maintenance_FillCareTbl
    @fromDate datetime,
    @toDate datetime
AS
    DELETE FROM tbl_mst_commission_maintenance WHERE comm_kind = 'CARE'
    INSERT INTO tbl_mst_commission_maintenance (comm_kind, user_code, loc_code, from_dt, to_dt, inv_count, labour, comm_value)
    SELECT 'CARE', h.user_code, h.loc_code, @fromDate, @toDate, COUNT(h.inv_no), SUM(ISNULL(h.labour_charge, 0)),
           SUM(ISNULL(h.labour_charge, 0)) * ISNULL((SELECT MAX(given_value) FROM tbl_mst_ranges WHERE type_code = 'SerCommCare'), 0) / 100
    FROM tbl_ser_invoice_hdr h
         LEFT OUTER JOIN tbl_ser_order o ON (o.ord_no = h.ord_no)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE DATEDIFF(day, @fromDate, h.trn_dt) >= 0 AND DATEDIFF(day, h.trn_dt, @toDate) >= 0
      AND ISNULL(o.billing_type, '') <> 'W' AND h.user_code IS NOT NULL
    GROUP BY h.user_code, h.loc_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_FillCareWtyTbl
    @fromDate datetime,
    @toDate datetime
AS
    DELETE FROM tbl_mst_commission_maintenance WHERE comm_kind = 'CARE_WTY'
    INSERT INTO tbl_mst_commission_maintenance (comm_kind, user_code, loc_code, from_dt, to_dt, inv_count, labour, comm_value)
    SELECT 'CARE_WTY', h.user_code, h.loc_code, @fromDate, @toDate, COUNT(h.inv_no), SUM(ISNULL(h.labour_charge, 0)),
           COUNT(h.inv_no) * ISNULL((SELECT MAX(given_value) FROM tbl_mst_ranges WHERE type_code = 'SerCommCareWty'), 0)
    FROM tbl_ser_invoice_hdr h
         LEFT OUTER JOIN tbl_ser_order o ON (o.ord_no = h.ord_no)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE DATEDIFF(day, @fromDate, h.trn_dt) >= 0 AND DATEDIFF(day, h.trn_dt, @toDate) >= 0
      AND o.billing_type = 'W' AND h.user_code IS NOT NULL
    GROUP BY h.user_code, h.loc_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_FillTechTbl
    @fromDate datetime,
    @toDate datetime
AS
    DELETE FROM tbl_mst_commission_maintenance WHERE comm_kind = 'TECH'
    INSERT INTO tbl_mst_commission_maintenance (comm_kind, user_code, loc_code, from_dt, to_dt, inv_count, labour, comm_value)
    SELECT 'TECH', o.tech_code, h.loc_code, @fromDate, @toDate, COUNT(h.inv_no), SUM(ISNULL(h.labour_charge, 0)),
           SUM(ISNULL(h.labour_charge, 0)) * ISNULL((SELECT MAX(given_value) FROM tbl_mst_ranges WHERE type_code = 'SerCommTech'), 0) / 100
    FROM tbl_ser_invoice_hdr h
         LEFT OUTER JOIN tbl_ser_order o ON (o.ord_no = h.ord_no)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE DATEDIFF(day, @fromDate, h.trn_dt) >= 0 AND DATEDIFF(day, h.trn_dt, @toDate) >= 0
      AND ISNULL(o.billing_type, '') <> 'W' AND o.tech_code IS NOT NULL
    GROUP BY o.tech_code, h.loc_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_FillTechWtyTbl
    @fromDate datetime,
    @toDate datetime
AS
    DELETE FROM tbl_mst_commission_maintenance WHERE comm_kind = 'TECH_WTY'
    INSERT INTO tbl_mst_commission_maintenance (comm_kind, user_code, loc_code, from_dt, to_dt, inv_count, labour, comm_value)
    SELECT 'TECH_WTY', o.tech_code, h.loc_code, @fromDate, @toDate, COUNT(h.inv_no), SUM(ISNULL(h.labour_charge, 0)),
           COUNT(h.inv_no) * ISNULL((SELECT MAX(given_value) FROM tbl_mst_ranges WHERE type_code = 'SerCommTechWty'), 0)
    FROM tbl_ser_invoice_hdr h
         LEFT OUTER JOIN tbl_ser_order o ON (o.ord_no = h.ord_no)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE DATEDIFF(day, @fromDate, h.trn_dt) >= 0 AND DATEDIFF(day, h.trn_dt, @toDate) >= 0
      AND o.billing_type = 'W' AND o.tech_code IS NOT NULL
    GROUP BY o.tech_code, h.loc_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_FillMgrTbl
    @fromDate datetime,
    @toDate datetime
AS
    DELETE FROM tbl_mst_commission_maintenance WHERE comm_kind = 'MGR'
    INSERT INTO tbl_mst_commission_maintenance (comm_kind, user_code, loc_code, from_dt, to_dt, inv_count, labour, comm_value)
    SELECT 'MGR', l.manager, h.loc_code, @fromDate, @toDate, COUNT(h.inv_no), SUM(ISNULL(h.labour_charge, 0)),
           SUM(ISNULL(h.labour_charge, 0)) * ISNULL((SELECT MAX(given_value) FROM tbl_mst_ranges WHERE type_code = 'SerCommMgr'), 0) / 100
    FROM tbl_ser_invoice_hdr h
         LEFT OUTER JOIN tbl_ser_order o ON (o.ord_no = h.ord_no)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE DATEDIFF(day, @fromDate, h.trn_dt) >= 0 AND DATEDIFF(day, h.trn_dt, @toDate) >= 0
      AND ISNULL(o.billing_type, '') <> 'W' AND l.manager IS NOT NULL
    GROUP BY l.manager, h.loc_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_FillMgrWtyTbl
    @fromDate datetime,
    @toDate datetime
AS
    DELETE FROM tbl_mst_commission_maintenance WHERE comm_kind = 'MGR_WTY'
    INSERT INTO tbl_mst_commission_maintenance (comm_kind, user_code, loc_code, from_dt, to_dt, inv_count, labour, comm_value)
    SELECT 'MGR_WTY', l.manager, h.loc_code, @fromDate, @toDate, COUNT(h.inv_no), SUM(ISNULL(h.labour_charge, 0)),
           COUNT(h.inv_no) * ISNULL((SELECT MAX(given_value) FROM tbl_mst_ranges WHERE type_code = 'SerCommMgrWty'), 0)
    FROM tbl_ser_invoice_hdr h
         LEFT OUTER JOIN tbl_ser_order o ON (o.ord_no = h.ord_no)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
    WHERE DATEDIFF(day, @fromDate, h.trn_dt) >= 0 AND DATEDIFF(day, h.trn_dt, @toDate) >= 0
      AND o.billing_type = 'W' AND l.manager IS NOT NULL
    GROUP BY l.manager, h.loc_code
GO


-- Read: the rows of one kind filled for @fromDate..@toDate, with names
-- (clsUserMasterHandler.careCommission, careCommissionWarranty, techCommission,
-- techCommissionWarranty, mgrCommission, mgrCommissionWarranty)
CREATE PROCEDURE spr_mst_commission_maintenance_care
    @fromDate datetime,
    @toDate datetime
AS
    SET NOCOUNT ON
    SELECT m.user_code, u.user_name, m.loc_code, l.loc_name, m.inv_count, m.labour, m.comm_value
    FROM tbl_mst_commission_maintenance m
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = m.user_code)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = m.loc_code)
    WHERE m.comm_kind = 'CARE' AND DATEDIFF(day, m.from_dt, @fromDate) = 0 AND DATEDIFF(day, m.to_dt, @toDate) = 0
    ORDER BY m.user_code, m.loc_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_care_wty
    @fromDate datetime,
    @toDate datetime
AS
    SET NOCOUNT ON
    SELECT m.user_code, u.user_name, m.loc_code, l.loc_name, m.inv_count, m.labour, m.comm_value
    FROM tbl_mst_commission_maintenance m
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = m.user_code)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = m.loc_code)
    WHERE m.comm_kind = 'CARE_WTY' AND DATEDIFF(day, m.from_dt, @fromDate) = 0 AND DATEDIFF(day, m.to_dt, @toDate) = 0
    ORDER BY m.user_code, m.loc_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_tech
    @fromDate datetime,
    @toDate datetime
AS
    SET NOCOUNT ON
    SELECT m.user_code, u.user_name, m.loc_code, l.loc_name, m.inv_count, m.labour, m.comm_value
    FROM tbl_mst_commission_maintenance m
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = m.user_code)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = m.loc_code)
    WHERE m.comm_kind = 'TECH' AND DATEDIFF(day, m.from_dt, @fromDate) = 0 AND DATEDIFF(day, m.to_dt, @toDate) = 0
    ORDER BY m.user_code, m.loc_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_tech_wty
    @fromDate datetime,
    @toDate datetime
AS
    SET NOCOUNT ON
    SELECT m.user_code, u.user_name, m.loc_code, l.loc_name, m.inv_count, m.labour, m.comm_value
    FROM tbl_mst_commission_maintenance m
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = m.user_code)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = m.loc_code)
    WHERE m.comm_kind = 'TECH_WTY' AND DATEDIFF(day, m.from_dt, @fromDate) = 0 AND DATEDIFF(day, m.to_dt, @toDate) = 0
    ORDER BY m.user_code, m.loc_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_mgr
    @fromDate datetime,
    @toDate datetime
AS
    SET NOCOUNT ON
    SELECT m.user_code, u.user_name, m.loc_code, l.loc_name, m.inv_count, m.labour, m.comm_value
    FROM tbl_mst_commission_maintenance m
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = m.user_code)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = m.loc_code)
    WHERE m.comm_kind = 'MGR' AND DATEDIFF(day, m.from_dt, @fromDate) = 0 AND DATEDIFF(day, m.to_dt, @toDate) = 0
    ORDER BY m.user_code, m.loc_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_mgr_wty
    @fromDate datetime,
    @toDate datetime
AS
    SET NOCOUNT ON
    SELECT m.user_code, u.user_name, m.loc_code, l.loc_name, m.inv_count, m.labour, m.comm_value
    FROM tbl_mst_commission_maintenance m
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = m.user_code)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = m.loc_code)
    WHERE m.comm_kind = 'MGR_WTY' AND DATEDIFF(day, m.from_dt, @fromDate) = 0 AND DATEDIFF(day, m.to_dt, @toDate) = 0
    ORDER BY m.user_code, m.loc_code
GO


-- Totals: per person, the commission of paid and warranty orders together
-- (clsUserMasterHandler.careCommissionTot, techCommissiontot, mgrCommissiontot)
CREATE PROCEDURE spr_mst_commission_maintenance_tot_care
    @fromDate datetime,
    @toDate datetime
AS
    SET NOCOUNT ON
    SELECT m.user_code, u.user_name, SUM(m.inv_count) AS inv_count, SUM(m.comm_value) AS comm_value
    FROM tbl_mst_commission_maintenance m
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = m.user_code)
    WHERE m.comm_kind IN ('CARE', 'CARE_WTY') AND DATEDIFF(day, m.from_dt, @fromDate) = 0 AND DATEDIFF(day, m.to_dt, @toDate) = 0
    GROUP BY m.user_code, u.user_name
    ORDER BY m.user_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_tot_tech
    @fromDate datetime,
    @toDate datetime
AS
    SET NOCOUNT ON
    SELECT m.user_code, u.user_name, SUM(m.inv_count) AS inv_count, SUM(m.comm_value) AS comm_value
    FROM tbl_mst_commission_maintenance m
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = m.user_code)
    WHERE m.comm_kind IN ('TECH', 'TECH_WTY') AND DATEDIFF(day, m.from_dt, @fromDate) = 0 AND DATEDIFF(day, m.to_dt, @toDate) = 0
    GROUP BY m.user_code, u.user_name
    ORDER BY m.user_code
GO

CREATE PROCEDURE spr_mst_commission_maintenance_tot_mgr
    @fromDate datetime,
    @toDate datetime
AS
    SET NOCOUNT ON
    SELECT m.user_code, u.user_name, SUM(m.inv_count) AS inv_count, SUM(m.comm_value) AS comm_value
    FROM tbl_mst_commission_maintenance m
         LEFT OUTER JOIN tbl_mst_user u ON (u.user_code = m.user_code)
    WHERE m.comm_kind IN ('MGR', 'MGR_WTY') AND DATEDIFF(day, m.from_dt, @fromDate) = 0 AND DATEDIFF(day, m.to_dt, @toDate) = 0
    GROUP BY m.user_code, u.user_name
    ORDER BY m.user_code
GO

-- Showroom (branch) commission ---------------------------------------------------------------

-- Mobile ('02') sales of each showroom (loc_type 'S') from @fromDate to @toDate (mm/dd/yyyy, whole
-- days) against its target (tbl_mst_target, category '02'): achieved is the percentage of the
-- target reached, and the showroom earns the given_value percent of its sales that the ranges of
-- type 'ShowroomComm' give that achievement (clsUserMasterHandler.showRoomCommission)
CREATE PROCEDURE spr_mst_commission_showrooms
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT s.loc_code, s.loc_name, s.qty, s.sales, t.[min], t.[target], t.target2, t.target3, t.ASP,
           s.sales * 100 / NULLIF(t.[target], 0) AS achieved,
           s.sales * ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r
                             WHERE r.type_code = 'ShowroomComm'
                               AND s.sales * 100 / NULLIF(t.[target], 0) BETWEEN r.range1 AND r.range2), 0) / 100 AS comm_value
    FROM (SELECT h.loc_code, l.loc_name, SUM(d.qty) AS qty, SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS sales
          FROM tbl_sal_invoice_hdr h
               INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
               INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
          WHERE l.loc_type = 'S' AND d.cat_code = '02'
            AND h.trn_dt >= CONVERT(datetime, @fromDate, 101) AND h.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate, 101))
          GROUP BY h.loc_code, l.loc_name) s
         LEFT OUTER JOIN tbl_mst_target t ON (t.loc_code = s.loc_code AND t.cat_code = '02')
    ORDER BY s.loc_code
GO

-- The same on net mobile sales, the showroom's returns of the period taken off
-- (clsUserMasterHandler.ShowRoomCommissionNew)
CREATE PROCEDURE spr_mst_commission_showrooms_New
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT s.loc_code, s.loc_name, s.qty, s.sales, t.[min], t.[target], t.target2, t.target3, t.ASP,
           s.sales * 100 / NULLIF(t.[target], 0) AS achieved,
           s.sales * ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r
                             WHERE r.type_code = 'ShowroomComm'
                               AND s.sales * 100 / NULLIF(t.[target], 0) BETWEEN r.range1 AND r.range2), 0) / 100 AS comm_value
    FROM (SELECT x.loc_code, l.loc_name, SUM(x.qty) AS qty, SUM(x.total) AS sales
          FROM (SELECT h.loc_code, d.qty, d.price * d.qty - ISNULL(d.disc, 0) AS total
                FROM tbl_sal_invoice_hdr h INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
                WHERE d.cat_code = '02'
                  AND h.trn_dt >= CONVERT(datetime, @fromDate, 101) AND h.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate, 101))
                UNION ALL
                SELECT rh.loc_code, -rd.inv_qty, -rd.rev_amt
                FROM tbl_sal_return_hdr rh INNER JOIN tbl_sal_return_det rd ON (rd.ret_no = rh.ret_no)
                WHERE rd.cat_code = '02'
                  AND rh.trn_dt >= CONVERT(datetime, @fromDate, 101) AND rh.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate, 101))) x
               INNER JOIN tbl_mst_location l ON (l.loc_code = x.loc_code)
          WHERE l.loc_type = 'S'
          GROUP BY x.loc_code, l.loc_name) s
         LEFT OUTER JOIN tbl_mst_target t ON (t.loc_code = s.loc_code AND t.cat_code = '02')
    ORDER BY s.loc_code
GO

-- Sales of the other categories (not '02') of each showroom from @fromDate to @toDate
-- (mm/dd/yyyy, whole days) and the given_value percent of them that the ranges of type
-- 'ShowroomCommOthers' give the sales value (clsUserMasterHandler.ShowRoomCommissionOthers)
CREATE PROCEDURE spr_mst_commission_showrooms_Others
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT s.loc_code, s.loc_name, s.qty, s.sales,
           s.sales * ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r
                             WHERE r.type_code = 'ShowroomCommOthers' AND s.sales BETWEEN r.range1 AND r.range2), 0) / 100 AS comm_value
    FROM (SELECT h.loc_code, l.loc_name, SUM(d.qty) AS qty, SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS sales
          FROM tbl_sal_invoice_hdr h
               INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
               INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
          WHERE l.loc_type = 'S' AND d.cat_code <> '02'
            AND h.trn_dt >= CONVERT(datetime, @fromDate, 101) AND h.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate, 101))
          GROUP BY h.loc_code, l.loc_name) s
    ORDER BY s.loc_code
GO

-- The figures of spr_mst_commission_showrooms_Others for the approval page
-- (clsUserMasterHandler.ShowRoomCommissionOthersApp2008)
CREATE PROCEDURE spr_mst_commission_showrooms_OthersApp
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    EXEC spr_mst_commission_showrooms_Others @fromDate, @toDate
GO

-- This month's mobile sales and commission of all showrooms together, as
-- spr_mst_commission_showrooms counts them per showroom (clsUserMasterHandler.ShowRoomCommissionTotal)
CREATE PROCEDURE spr_mst_commission_showrooms_Total
AS
    SET NOCOUNT ON
    SELECT COUNT(*) AS showrooms, ISNULL(SUM(c.qty), 0) AS qty, ISNULL(SUM(c.sales), 0) AS sales,
           ISNULL(SUM(c.comm_value), 0) AS comm_value
    FROM (SELECT s.qty, s.sales,
                 s.sales * ISNULL((SELECT MAX(r.given_value) FROM tbl_mst_ranges r
                                   WHERE r.type_code = 'ShowroomComm'
                                     AND s.sales * 100 / NULLIF(t.[target], 0) BETWEEN r.range1 AND r.range2), 0) / 100 AS comm_value
          FROM (SELECT h.loc_code, SUM(d.qty) AS qty, SUM(d.price * d.qty - ISNULL(d.disc, 0)) AS sales
                FROM tbl_sal_invoice_hdr h
                     INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
                     INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
                WHERE l.loc_type = 'S' AND d.cat_code = '02' AND DATEDIFF(month, h.trn_dt, GETDATE()) = 0
                GROUP BY h.loc_code) s
               LEFT OUTER JOIN tbl_mst_target t ON (t.loc_code = s.loc_code AND t.cat_code = '02')) c
GO
