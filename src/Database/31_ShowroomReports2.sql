-- Showroom reports (2) (clsShowroomReportHandler, jobs J18-J35): brand, Nokia and accessory
-- inventory and sales matrices, quantity snapshots, coupons, field visits, branch sales.
-- Dates reach these procedures as mm/dd/yyyy text (clsCommonFunctions.InvertDateMonth) and cover
-- whole days. A list parameter (@province_codes, @regions, @brands, @branches, @locations,
-- @userLocation, @region_codes) holds codes, quoted or bare, separated by commas; an empty or
-- missing list does not filter. Accessories are the stock items of tbl_model_acc; Nokia and SE are
-- the brands 'NOKIA' and 'SE'; own shops are showrooms (loc_type 'S'), the main store is loc_type
-- 'G' with loc_type2 'M', workshops are loc_type 'W' and transit locations loc_type 'T'.

-- 1 when @code is one of the codes in @list, or @list is empty
CREATE FUNCTION dbo.fn_shw_in_list(@code varchar(50), @list varchar(4000))
RETURNS int
AS
BEGIN
    IF ISNULL(@list, '') = ''
        RETURN 1
    IF CHARINDEX(',' + ISNULL(@code, '') + ',', ',' + REPLACE(REPLACE(@list, '''', ''), ' ', '') + ',') > 0
        RETURN 1
    RETURN 0
END
GO

-- Stock on hand with its item, brand, location and province
CREATE VIEW dbo.view_shw_stock_lines AS
SELECT soh.loc_code, l.loc_name, l.loc_type, l.loc_type2, l.province_code, p.province_name,
       soh.stk_code, s.stk_desc, s.cat_code, s.model_code, m.brand_code, soh.mobile_type, soh.qty
FROM tbl_gen_stock_on_hand soh
     INNER JOIN tbl_mst_stock s ON (s.stk_code = soh.stk_code)
     INNER JOIN tbl_mst_location l ON (l.loc_code = soh.loc_code)
     LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
     LEFT OUTER JOIN tbl_mst_province p ON (p.province_code = l.province_code)
GO

-- Sales invoice lines, net of their returns, with item, brand, location and province
CREATE VIEW dbo.view_shw_sales_lines AS
SELECT h.inv_no, h.trn_dt, h.loc_code, l.loc_name, l.loc_type, l.loc_type2, l.province_code,
       h.user_code, h.custm_code, d.line_no, d.stk_code, s.stk_desc, d.cat_code, s.model_code, m.brand_code,
       ISNULL(d.qty, 0) - ISNULL(r.inv_qty, 0) AS qty,
       ISNULL(d.final_price, 0) - ISNULL(r.rev_amt, 0) AS amount
FROM tbl_sal_invoice_hdr h
     INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
     INNER JOIN tbl_mst_location l ON (l.loc_code = h.loc_code)
     INNER JOIN tbl_mst_stock s ON (s.stk_code = d.stk_code)
     LEFT OUTER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
     LEFT OUTER JOIN tbl_sal_return_det r ON (r.inv_line_no = d.line_no)
GO

-- J18 Brand inventory matrix ------------------------------------------------------------------

-- Quantity on hand per item and location of one category and brand (acerInventory)
CREATE PROCEDURE spr_gen_inventory_acer
    @cat_code varchar(20),
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, stk_desc, loc_code, loc_name, SUM(qty) AS qty
    FROM view_shw_stock_lines
    WHERE cat_code = @cat_code AND brand_code = @brand_code
    GROUP BY stk_code, stk_desc, loc_code, loc_name
    ORDER BY stk_code, loc_code
GO

-- The same, for the locations of the provinces in @province_codes (acerInventoryV2)
CREATE PROCEDURE spr_gen_inventory_acer_v2
    @cat_code varchar(20),
    @brand_code varchar(20),
    @province_codes varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT stk_code, stk_desc, loc_code, loc_name, province_code, SUM(qty) AS qty
    FROM view_shw_stock_lines
    WHERE cat_code = @cat_code AND brand_code = @brand_code
      AND dbo.fn_shw_in_list(province_code, @province_codes) = 1
    GROUP BY stk_code, stk_desc, loc_code, loc_name, province_code
    ORDER BY stk_code, loc_code
GO

-- Matrix cells: quantity per item and location, over the user's locations (@userLocation);
-- @discard 'Y' leaves out cells that hold nothing (acerStockOnHandDetails)
CREATE PROCEDURE spr_gen_inventory_acer_stk_qty
    @discard varchar(1) = 'N',
    @cat_code varchar(20),
    @userLocation varchar(4000) = NULL,
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, loc_code, SUM(qty) AS qty
    FROM view_shw_stock_lines
    WHERE cat_code = @cat_code AND brand_code = @brand_code
      AND dbo.fn_shw_in_list(loc_code, @userLocation) = 1
    GROUP BY stk_code, loc_code
    HAVING ISNULL(@discard, 'N') <> 'Y' OR SUM(qty) <> 0
    ORDER BY stk_code, loc_code
GO

-- The same cells counting only stock ready for sale (mobile_type 'SL') (acerStockOnHandDetailsReady)
CREATE PROCEDURE spr_gen_inventory_acer_stk_qty_ready
    @discard varchar(1) = 'N',
    @cat_code varchar(20),
    @userLocation varchar(4000) = NULL,
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, loc_code, SUM(qty) AS qty
    FROM view_shw_stock_lines
    WHERE cat_code = @cat_code AND brand_code = @brand_code AND mobile_type = 'SL'
      AND dbo.fn_shw_in_list(loc_code, @userLocation) = 1
    GROUP BY stk_code, loc_code
    HAVING ISNULL(@discard, 'N') <> 'Y' OR SUM(qty) <> 0
    ORDER BY stk_code, loc_code
GO

-- Matrix cells per item and province (acerStockOnHandDetailsByProvince)
CREATE PROCEDURE spr_gen_inventory_acer_stk_qty2
    @discard varchar(1) = 'N',
    @cat_code varchar(20),
    @userLocation varchar(4000) = NULL,
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, province_code, SUM(qty) AS qty
    FROM view_shw_stock_lines
    WHERE cat_code = @cat_code AND brand_code = @brand_code
      AND dbo.fn_shw_in_list(loc_code, @userLocation) = 1
    GROUP BY stk_code, province_code
    HAVING ISNULL(@discard, 'N') <> 'Y' OR SUM(qty) <> 0
    ORDER BY stk_code, province_code
GO

-- Matrix rows: the items of the category and brand with their total on hand (acerStockOnHandStocks)
CREATE PROCEDURE spr_gen_inventory_acer_stk
    @cat_code varchar(20),
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT s.stk_code, s.stk_desc, ISNULL(SUM(soh.qty), 0) AS qty
    FROM tbl_mst_stock s
         INNER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
         LEFT OUTER JOIN tbl_gen_stock_on_hand soh ON (soh.stk_code = s.stk_code)
    WHERE s.cat_code = @cat_code AND m.brand_code = @brand_code
    GROUP BY s.stk_code, s.stk_desc
    ORDER BY s.stk_code
GO

-- Matrix columns: the user's locations that hold the category and brand; @discard 'Y' leaves out
-- those whose total is nothing (acerStockOnHandLocs)
CREATE PROCEDURE spr_gen_inventory_acer_loc
    @discard varchar(1) = 'N',
    @cat_code varchar(20),
    @userLocation varchar(4000) = NULL,
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, SUM(qty) AS qty
    FROM view_shw_stock_lines
    WHERE cat_code = @cat_code AND brand_code = @brand_code
      AND dbo.fn_shw_in_list(loc_code, @userLocation) = 1
    GROUP BY loc_code, loc_name
    HAVING ISNULL(@discard, 'N') <> 'Y' OR SUM(qty) <> 0
    ORDER BY loc_code
GO

-- The same columns with their province, in province order (acerStockOnHandLocsNew)
CREATE PROCEDURE spr_gen_inventory_acer_loc_new
    @discard varchar(1) = 'N',
    @cat_code varchar(20),
    @userLocation varchar(4000) = NULL,
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT province_code, province_name, loc_code, loc_name, SUM(qty) AS qty
    FROM view_shw_stock_lines
    WHERE cat_code = @cat_code AND brand_code = @brand_code
      AND dbo.fn_shw_in_list(loc_code, @userLocation) = 1
    GROUP BY province_code, province_name, loc_code, loc_name
    HAVING ISNULL(@discard, 'N') <> 'Y' OR SUM(qty) <> 0
    ORDER BY province_code, loc_code
GO

-- Matrix columns per province (acerStockOnHandProvinces)
CREATE PROCEDURE spr_gen_inventory_acer_loc2
    @discard varchar(1) = 'N',
    @cat_code varchar(20),
    @userLocation varchar(4000) = NULL,
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT province_code, province_name, SUM(qty) AS qty
    FROM view_shw_stock_lines
    WHERE cat_code = @cat_code AND brand_code = @brand_code
      AND dbo.fn_shw_in_list(loc_code, @userLocation) = 1
    GROUP BY province_code, province_name
    HAVING ISNULL(@discard, 'N') <> 'Y' OR SUM(qty) <> 0
    ORDER BY province_code
GO

-- Showrooms that have the category and brand's items in stock (showroomAccAvailability)
CREATE PROCEDURE spr_shw_Acc_availability
    @cat_code varchar(20),
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, stk_desc, loc_code, loc_name, SUM(qty) AS qty
    FROM view_shw_stock_lines
    WHERE cat_code = @cat_code AND brand_code = @brand_code AND loc_type = 'S'
    GROUP BY stk_code, stk_desc, loc_code, loc_name
    HAVING SUM(qty) > 0
    ORDER BY stk_code, loc_code
GO

-- J19 Components pivot report: the same matrix over one category and brand's component items --

CREATE PROCEDURE spr_gen_inventory_components_stk_qty
    @discard varchar(1) = 'N',
    @cat_code varchar(20),
    @userLocation varchar(4000) = NULL,
    @brand_code varchar(20)
AS
    EXEC spr_gen_inventory_acer_stk_qty @discard, @cat_code, @userLocation, @brand_code
GO

CREATE PROCEDURE spr_gen_inventory_component_stk
    @cat_code varchar(20),
    @brand_code varchar(20)
AS
    EXEC spr_gen_inventory_acer_stk @cat_code, @brand_code
GO

CREATE PROCEDURE spr_gen_inventory_components_loc
    @discard varchar(1) = 'N',
    @cat_code varchar(20),
    @userLocation varchar(4000) = NULL,
    @brand_code varchar(20)
AS
    EXEC spr_gen_inventory_acer_loc @discard, @cat_code, @userLocation, @brand_code
GO

-- J20 Accessories stock on hand ---------------------------------------------------------------

-- Per accessory item of the category and location: on hand now and sold from @fromDate to
-- @toDate (accStockOnHandDetails)
CREATE PROCEDURE spr_gen_inventory_acc_stk_qty
    @cat_code varchar(20),
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT soh.stk_code, soh.stk_desc, soh.loc_code, soh.loc_name, SUM(soh.qty) AS qty,
           ISNULL((SELECT SUM(sales.qty) FROM view_shw_sales_lines sales
                   WHERE sales.stk_code = soh.stk_code AND sales.loc_code = soh.loc_code
                     AND sales.trn_dt >= CONVERT(datetime, @fromDate, 103)
                     AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate, 103))), 0) AS sold_qty
    FROM view_shw_stock_lines soh
    WHERE soh.cat_code = @cat_code AND soh.stk_code IN (SELECT stk_code FROM tbl_model_acc)
    GROUP BY soh.stk_code, soh.stk_desc, soh.loc_code, soh.loc_name
    ORDER BY soh.stk_code, soh.loc_code
GO

-- Accessory items in the stock snapshot taken on @date, with their total (accStockOnHandStocksDated)
CREATE PROCEDURE spr_gen_inventory_acc_stk_dated
    @date varchar(20)
AS
    SET NOCOUNT ON
    SELECT snap.stk_code, s.stk_desc, SUM(snap.qty) AS qty
    FROM tbl_str_snapshot snap INNER JOIN tbl_mst_stock s ON (s.stk_code = snap.stk_code)
    WHERE snap.created_dt >= CONVERT(datetime, @date) AND snap.created_dt < DATEADD(day, 1, CONVERT(datetime, @date))
      AND snap.stk_code IN (SELECT stk_code FROM tbl_model_acc)
    GROUP BY snap.stk_code, s.stk_desc
    ORDER BY snap.stk_code
GO

-- Snapshot cells per accessory item and location on @date (accStockOnHandDetailsDated)
CREATE PROCEDURE spr_gen_inventory_acc_stk_qty_dated
    @date varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, loc_code, SUM(qty) AS qty
    FROM tbl_str_snapshot
    WHERE created_dt >= CONVERT(datetime, @date) AND created_dt < DATEADD(day, 1, CONVERT(datetime, @date))
      AND stk_code IN (SELECT stk_code FROM tbl_model_acc)
    GROUP BY stk_code, loc_code
    ORDER BY stk_code, loc_code
GO

-- Locations in the accessory snapshot on @date (accStockOnHandLocsDated)
CREATE PROCEDURE spr_gen_inventory_acc_loc
    @date varchar(20)
AS
    SET NOCOUNT ON
    SELECT snap.loc_code, l.loc_name, SUM(snap.qty) AS qty
    FROM tbl_str_snapshot snap INNER JOIN tbl_mst_location l ON (l.loc_code = snap.loc_code)
    WHERE snap.created_dt >= CONVERT(datetime, @date) AND snap.created_dt < DATEADD(day, 1, CONVERT(datetime, @date))
      AND snap.stk_code IN (SELECT stk_code FROM tbl_model_acc)
    GROUP BY snap.loc_code, l.loc_name
    ORDER BY snap.loc_code
GO

-- J21 Brand sales matrix ----------------------------------------------------------------------

-- Net quantity and amount sold per location and item of one category and brand (acerSales)
CREATE PROCEDURE spr_shw_Acer_Sales
    @dateFrom varchar(20),
    @dateTo varchar(20),
    @cat_code varchar(20),
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, stk_code, stk_desc, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @dateFrom) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @dateTo))
      AND cat_code = @cat_code AND brand_code = @brand_code
    GROUP BY loc_code, loc_name, stk_code, stk_desc
    ORDER BY loc_code, stk_code
GO

-- The same for the locations of the provinces in @province_codes (acerSalesByRegion)
CREATE PROCEDURE spr_shw_Acer_Sales_by_region
    @dateFrom varchar(20),
    @dateTo varchar(20),
    @cat_code varchar(20),
    @brand_code varchar(20),
    @province_codes varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, stk_code, stk_desc, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @dateFrom) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @dateTo))
      AND cat_code = @cat_code AND brand_code = @brand_code
      AND dbo.fn_shw_in_list(province_code, @province_codes) = 1
    GROUP BY loc_code, loc_name, stk_code, stk_desc
    ORDER BY loc_code, stk_code
GO

-- Matrix cells: net quantity sold per item and location (acerSalesDetails)
CREATE PROCEDURE spr_shw_sold_acer_stk_qty
    @fromDate varchar(20),
    @toDate varchar(20),
    @cat_code varchar(20),
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, loc_code, SUM(qty) AS qty
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND cat_code = @cat_code AND brand_code = @brand_code
    GROUP BY stk_code, loc_code
    ORDER BY stk_code, loc_code
GO

CREATE PROCEDURE spr_shw_sold_acer_stk_qty_by_region
    @fromDate varchar(20),
    @toDate varchar(20),
    @cat_code varchar(20),
    @brand_code varchar(20),
    @province_codes varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT stk_code, loc_code, SUM(qty) AS qty
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND cat_code = @cat_code AND brand_code = @brand_code
      AND dbo.fn_shw_in_list(province_code, @province_codes) = 1
    GROUP BY stk_code, loc_code
    ORDER BY stk_code, loc_code
GO

-- Matrix rows: the items sold, with their totals (acerSoldStocks)
CREATE PROCEDURE spr_shw_sold_acer_stk
    @fromDate varchar(20),
    @toDate varchar(20),
    @cat_code varchar(20),
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, stk_desc, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND cat_code = @cat_code AND brand_code = @brand_code
    GROUP BY stk_code, stk_desc
    ORDER BY stk_code
GO

CREATE PROCEDURE spr_shw_sold_acer_stk_by_region
    @fromDate varchar(20),
    @toDate varchar(20),
    @cat_code varchar(20),
    @brand_code varchar(20),
    @province_codes varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT stk_code, stk_desc, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND cat_code = @cat_code AND brand_code = @brand_code
      AND dbo.fn_shw_in_list(province_code, @province_codes) = 1
    GROUP BY stk_code, stk_desc
    ORDER BY stk_code
GO

-- Matrix columns: the locations that sold, with their totals (acerSoldLocs)
CREATE PROCEDURE spr_shw_sold_acer_loc
    @fromDate varchar(20),
    @toDate varchar(20),
    @cat_code varchar(20),
    @brand_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND cat_code = @cat_code AND brand_code = @brand_code
    GROUP BY loc_code, loc_name
    ORDER BY loc_code
GO

CREATE PROCEDURE spr_shw_sold_acer_loc_by_region
    @fromDate varchar(20),
    @toDate varchar(20),
    @cat_code varchar(20),
    @brand_code varchar(20),
    @province_codes varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND cat_code = @cat_code AND brand_code = @brand_code
      AND dbo.fn_shw_in_list(province_code, @province_codes) = 1
    GROUP BY loc_code, loc_name
    ORDER BY loc_code
GO

-- J22 All-brands sales matrix -----------------------------------------------------------------
-- @loc_type2 '' takes every location; @user_code, when given, keeps the user's locations
-- (tbl_umt_location); @regions keeps the locations of the regions' provinces.

-- Matrix cells: net quantity sold per brand and location (brandSalesDetails)
CREATE PROCEDURE spr_shw_sold_brand_stk_qty
    @fromDate varchar(20),
    @toDate varchar(20),
    @loc_type2 varchar(1) = NULL,
    @user_code varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT brand_code, loc_code, SUM(qty) AS qty
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND (ISNULL(@loc_type2, '') = '' OR loc_type2 = @loc_type2)
      AND (ISNULL(@user_code, '') = '' OR loc_code IN (SELECT loc_code FROM tbl_umt_location WHERE user_code = @user_code))
    GROUP BY brand_code, loc_code
    ORDER BY brand_code, loc_code
GO

-- The same cells as net amount when @IsValue is 'Y' or '1', else as quantity (brandSalesDetails2008Value)
CREATE PROCEDURE spr_shw_sold_brand_stk_qty_Value
    @fromDate varchar(20),
    @toDate varchar(20),
    @loc_type2 varchar(1) = NULL,
    @user_code varchar(20) = NULL,
    @IsValue varchar(5) = 'N'
AS
    SET NOCOUNT ON
    SELECT brand_code, loc_code,
           SUM(CASE WHEN @IsValue IN ('Y', '1', 'True') THEN amount ELSE qty END) AS qty
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND (ISNULL(@loc_type2, '') = '' OR loc_type2 = @loc_type2)
      AND (ISNULL(@user_code, '') = '' OR loc_code IN (SELECT loc_code FROM tbl_umt_location WHERE user_code = @user_code))
    GROUP BY brand_code, loc_code
    ORDER BY brand_code, loc_code
GO

-- The same per brand and day (day as mm/dd/yyyy) (brandSalesDetails2008ValueByDay)
CREATE PROCEDURE spr_shw_sold_brand_stk_qty_value_ByDay
    @fromDate varchar(20),
    @toDate varchar(20),
    @loc_type2 varchar(1) = NULL,
    @user_code varchar(20) = NULL,
    @IsValue varchar(5) = 'N'
AS
    SET NOCOUNT ON
    SELECT brand_code, CONVERT(varchar(10), trn_dt, 101) AS dt,
           SUM(CASE WHEN @IsValue IN ('Y', '1', 'True') THEN amount ELSE qty END) AS qty
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND (ISNULL(@loc_type2, '') = '' OR loc_type2 = @loc_type2)
      AND (ISNULL(@user_code, '') = '' OR loc_code IN (SELECT loc_code FROM tbl_umt_location WHERE user_code = @user_code))
    GROUP BY brand_code, CONVERT(varchar(10), trn_dt, 101)
    ORDER BY brand_code, CONVERT(varchar(10), trn_dt, 101)
GO

-- The days of the range that have sales, with their day of the year (brandSalesDays)
CREATE PROCEDURE spr_shw_sold_brand_GetDAyInYear
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT DATEPART(dayofyear, trn_dt) AS day_no, CONVERT(varchar(10), trn_dt, 101) AS dt
    FROM tbl_sal_invoice_hdr
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
    GROUP BY DATEPART(dayofyear, trn_dt), CONVERT(varchar(10), trn_dt, 101)
    ORDER BY DATEPART(dayofyear, trn_dt)
GO

-- Matrix cells per brand and location, for the regions and brands listed (brandSalesDetailsByRegions)
CREATE PROCEDURE spr_shw_sold_brand_stk_qty_by_region
    @fromDate varchar(20),
    @toDate varchar(20),
    @regions varchar(4000) = NULL,
    @brands varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT brand_code, loc_code, SUM(qty) AS qty
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND (ISNULL(@regions, '') = '' OR province_code IN (SELECT province_code FROM tbl_mst_region WHERE dbo.fn_shw_in_list(region_code, @regions) = 1))
      AND dbo.fn_shw_in_list(brand_code, @brands) = 1
    GROUP BY brand_code, loc_code
    ORDER BY brand_code, loc_code
GO

-- Matrix rows: brands sold with totals, ordered by @order_by: 'qty' or 'amount' (largest first),
-- else by brand (brandSoldStocks)
CREATE PROCEDURE spr_shw_sold_brand_stk
    @fromDate varchar(20),
    @toDate varchar(20),
    @loc_type2 varchar(1) = NULL,
    @order_by varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT sales.brand_code, b.brand_name, SUM(sales.qty) AS qty, SUM(sales.amount) AS amount
    FROM view_shw_sales_lines sales LEFT OUTER JOIN tbl_mst_brand b ON (b.brand_code = sales.brand_code)
    WHERE sales.trn_dt >= CONVERT(datetime, @fromDate) AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND (ISNULL(@loc_type2, '') = '' OR sales.loc_type2 = @loc_type2)
    GROUP BY sales.brand_code, b.brand_name
    ORDER BY CASE WHEN @order_by = 'qty' THEN SUM(sales.qty) ELSE 0 END DESC,
             CASE WHEN @order_by = 'amount' THEN SUM(sales.amount) ELSE 0 END DESC, sales.brand_code
GO

CREATE PROCEDURE spr_shw_sold_brand_stk_by_region
    @fromDate varchar(20),
    @toDate varchar(20),
    @regions varchar(4000) = NULL,
    @brands varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT sales.brand_code, b.brand_name, SUM(sales.qty) AS qty, SUM(sales.amount) AS amount
    FROM view_shw_sales_lines sales LEFT OUTER JOIN tbl_mst_brand b ON (b.brand_code = sales.brand_code)
    WHERE sales.trn_dt >= CONVERT(datetime, @fromDate) AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND (ISNULL(@regions, '') = '' OR sales.province_code IN (SELECT province_code FROM tbl_mst_region WHERE dbo.fn_shw_in_list(region_code, @regions) = 1))
      AND dbo.fn_shw_in_list(sales.brand_code, @brands) = 1
    GROUP BY sales.brand_code, b.brand_name
    ORDER BY sales.brand_code
GO

-- Matrix columns: locations with totals (brandSoldLocs)
CREATE PROCEDURE spr_shw_sold_brand_loc
    @fromDate varchar(20),
    @toDate varchar(20),
    @loc_type2 varchar(1) = NULL
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND (ISNULL(@loc_type2, '') = '' OR loc_type2 = @loc_type2)
    GROUP BY loc_code, loc_name
    ORDER BY loc_code
GO

-- Columns per zone (province) (brandSoldLocsZone)
CREATE PROCEDURE spr_shw_sold_brand_loc_ZONE
    @fromDate varchar(20),
    @toDate varchar(20),
    @loc_type2 varchar(1) = NULL
AS
    SET NOCOUNT ON
    SELECT sales.province_code, p.province_name, SUM(sales.qty) AS qty, SUM(sales.amount) AS amount
    FROM view_shw_sales_lines sales LEFT OUTER JOIN tbl_mst_province p ON (p.province_code = sales.province_code)
    WHERE sales.trn_dt >= CONVERT(datetime, @fromDate) AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND (ISNULL(@loc_type2, '') = '' OR sales.loc_type2 = @loc_type2)
    GROUP BY sales.province_code, p.province_name
    ORDER BY sales.province_code
GO

-- Columns: the locations of zone @UserZone (brandSoldLocsZoneUser)
CREATE PROCEDURE spr_shw_sold_brand_loc_ZONE_User
    @fromDate varchar(20),
    @toDate varchar(20),
    @loc_type2 varchar(1) = NULL,
    @UserZone int
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND (ISNULL(@loc_type2, '') = '' OR loc_type2 = @loc_type2)
      AND province_code = CONVERT(varchar(20), @UserZone)
    GROUP BY loc_code, loc_name
    ORDER BY loc_code
GO

CREATE PROCEDURE spr_shw_sold_brand_loc_by_region
    @fromDate varchar(20),
    @toDate varchar(20),
    @regions varchar(4000) = NULL,
    @brands varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND (ISNULL(@regions, '') = '' OR province_code IN (SELECT province_code FROM tbl_mst_region WHERE dbo.fn_shw_in_list(region_code, @regions) = 1))
      AND dbo.fn_shw_in_list(brand_code, @brands) = 1
    GROUP BY loc_code, loc_name
    ORDER BY loc_code
GO

-- J23 Nokia sales matrix ----------------------------------------------------------------------

-- Matrix cells: net Nokia quantity sold per item and location in one category (nokiaSalesDetails)
CREATE PROCEDURE spr_shw_sold_nokia_stk_qty
    @fromDate varchar(20),
    @toDate varchar(20),
    @cat_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, loc_code, SUM(qty) AS qty
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND cat_code = @cat_code AND brand_code = 'NOKIA'
    GROUP BY stk_code, loc_code
    ORDER BY stk_code, loc_code
GO

-- Matrix rows: items of the category and brand sold, with totals (NokiaSoldStocks)
CREATE PROCEDURE spr_shw_sold_nokia_stk
    @fromDate varchar(20),
    @toDate varchar(20),
    @cat_code varchar(20),
    @brand_code varchar(20)
AS
    EXEC spr_shw_sold_acer_stk @fromDate, @toDate, @cat_code, @brand_code
GO

-- Matrix columns: the locations that sold Nokia items in the range (nokiaSoldLocs)
CREATE PROCEDURE spr_shw_sold_nokia_loc
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code = 'NOKIA'
    GROUP BY loc_code, loc_name
    ORDER BY loc_code
GO

-- The same showrooms with their province, in province order (NokiaSoldLocs2)
CREATE PROCEDURE spr_shw_sold_nokia_loc2
AS
    SET NOCOUNT ON
    SELECT l.province_code, p.province_name, l.loc_code, l.loc_name
    FROM tbl_mst_location l LEFT OUTER JOIN tbl_mst_province p ON (p.province_code = l.province_code)
    WHERE l.loc_type = 'S' AND ISNULL(l.active, 'Y') = 'Y'
    ORDER BY l.province_code, l.loc_code
GO

-- Nokia items sold at one location (NokiaSoldLocs2(LocCode, …))
CREATE PROCEDURE spr_shw_sold_nokia_loc_code
    @fromDate varchar(20),
    @toDate varchar(20),
    @locCode varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, stk_desc, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND loc_code = @locCode AND brand_code = 'NOKIA'
    GROUP BY stk_code, stk_desc
    ORDER BY stk_code
GO

-- J24 Nokia and SE sold reports: net sales of the brands NOKIA and SE ---------------------------

-- Per brand and item (NokiaSESoldStocks)
CREATE PROCEDURE spr_shw_sold_nokia_SE_stk
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT brand_code, stk_code, stk_desc, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code IN ('NOKIA', 'SE')
    GROUP BY brand_code, stk_code, stk_desc
    ORDER BY brand_code, stk_code
GO

-- Per brand and model (NokiaSESoldStocks2)
CREATE PROCEDURE spr_shw_sold_nokia_SE_stk2
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT brand_code, model_code, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code IN ('NOKIA', 'SE')
    GROUP BY brand_code, model_code
    ORDER BY brand_code, model_code
GO

-- Per location and brand (NokiaSESoldStocks3)
CREATE PROCEDURE spr_shw_sold_nokia_SE_stk3
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, brand_code, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code IN ('NOKIA', 'SE')
    GROUP BY loc_code, loc_name, brand_code
    ORDER BY loc_code, brand_code
GO

-- Per brand and category (NokiaSESoldStocks4)
CREATE PROCEDURE spr_shw_sold_nokia_SE_stk4
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT brand_code, cat_code, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code IN ('NOKIA', 'SE')
    GROUP BY brand_code, cat_code
    ORDER BY brand_code, cat_code
GO

-- Per day (mm/dd/yyyy) and brand (NokiaSESoldStocks5)
CREATE PROCEDURE spr_shw_sold_nokia_SE_stk5
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT CONVERT(varchar(10), trn_dt, 101) AS dt, brand_code, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code IN ('NOKIA', 'SE')
    GROUP BY CONVERT(varchar(10), trn_dt, 101), brand_code
    ORDER BY CONVERT(varchar(10), trn_dt, 101), brand_code
GO

-- Per salesman and brand (NokiaSESoldStocks6)
CREATE PROCEDURE spr_shw_sold_nokia_SE_stk6
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT user_code, brand_code, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code IN ('NOKIA', 'SE')
    GROUP BY user_code, brand_code
    ORDER BY user_code, brand_code
GO

-- Locations that sold either brand (NokiaSESoldLocs)
CREATE PROCEDURE spr_shw_sold_nokia_SE_loc
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code IN ('NOKIA', 'SE')
    GROUP BY loc_code, loc_name
    ORDER BY loc_code
GO

-- Quantity per item and location (NokiaSESoldQty)
CREATE PROCEDURE spr_shw_sold_nokia_SE_qty
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, loc_code, SUM(qty) AS qty
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code IN ('NOKIA', 'SE')
    GROUP BY stk_code, loc_code
    ORDER BY stk_code, loc_code
GO

-- Amount per item and location (NokiaSESoldPrice)
CREATE PROCEDURE spr_shw_sold_nokia_SE_value
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, loc_code, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code IN ('NOKIA', 'SE')
    GROUP BY stk_code, loc_code
    ORDER BY stk_code, loc_code
GO

-- J25 Nokia daily sales and stock -------------------------------------------------------------
-- Sales: net quantity and amount per day and location of one brand and category; @discard 'Y'
-- leaves out rows that net to nothing. Stock: on hand per location with the quantity sold in the
-- range; @limit above 0 keeps the locations holding at most @limit.

-- National daily sales (nokiaDailySales)
CREATE PROCEDURE spr_shw_daile_nokia_sales
    @fromDate varchar(20),
    @toDate varchar(20),
    @discard varchar(1) = 'N',
    @brand_code varchar(20),
    @cat_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT CONVERT(varchar(10), trn_dt, 101) AS dt, loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code = @brand_code AND cat_code = @cat_code
    GROUP BY CONVERT(varchar(10), trn_dt, 101), loc_code, loc_name
    HAVING ISNULL(@discard, 'N') <> 'Y' OR SUM(qty) <> 0
    ORDER BY CONVERT(varchar(10), trn_dt, 101), loc_code
GO

-- National daily stock (nokiaDailyStocks)
CREATE PROCEDURE spr_shw_daile_nokia_stk
    @fromDate varchar(20),
    @toDate varchar(20),
    @limit int = 0,
    @brand_code varchar(20),
    @cat_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT soh.loc_code, soh.loc_name, SUM(soh.qty) AS qty,
           ISNULL((SELECT SUM(sales.qty) FROM view_shw_sales_lines sales
                   WHERE sales.loc_code = soh.loc_code AND sales.brand_code = @brand_code AND sales.cat_code = @cat_code
                     AND sales.trn_dt >= CONVERT(datetime, @fromDate)
                     AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))), 0) AS sold_qty
    FROM view_shw_stock_lines soh
    WHERE soh.brand_code = @brand_code AND soh.cat_code = @cat_code
    GROUP BY soh.loc_code, soh.loc_name
    HAVING ISNULL(@limit, 0) = 0 OR SUM(soh.qty) <= @limit
    ORDER BY soh.loc_code
GO

-- For the locations of the regions' provinces (nokiaDailySalesregional)
CREATE PROCEDURE spr_shw_daile_nokia_sales_by_region
    @fromDate varchar(20),
    @toDate varchar(20),
    @discard varchar(1) = 'N',
    @brand_code varchar(20),
    @cat_code varchar(20),
    @region_codes varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT CONVERT(varchar(10), trn_dt, 101) AS dt, loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code = @brand_code AND cat_code = @cat_code
      AND (ISNULL(@region_codes, '') = '' OR province_code IN (SELECT province_code FROM tbl_mst_region WHERE dbo.fn_shw_in_list(region_code, @region_codes) = 1))
    GROUP BY CONVERT(varchar(10), trn_dt, 101), loc_code, loc_name
    HAVING ISNULL(@discard, 'N') <> 'Y' OR SUM(qty) <> 0
    ORDER BY CONVERT(varchar(10), trn_dt, 101), loc_code
GO

-- For the locations of the regions' provinces (nokiaDailyStocksregional)
CREATE PROCEDURE spr_shw_daile_nokia_stk_by_region
    @fromDate varchar(20),
    @toDate varchar(20),
    @limit int = 0,
    @brand_code varchar(20),
    @cat_code varchar(20),
    @region_codes varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT soh.loc_code, soh.loc_name, SUM(soh.qty) AS qty,
           ISNULL((SELECT SUM(sales.qty) FROM view_shw_sales_lines sales
                   WHERE sales.loc_code = soh.loc_code AND sales.brand_code = @brand_code AND sales.cat_code = @cat_code
                     AND sales.trn_dt >= CONVERT(datetime, @fromDate)
                     AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))), 0) AS sold_qty
    FROM view_shw_stock_lines soh
    WHERE soh.brand_code = @brand_code AND soh.cat_code = @cat_code
      AND (ISNULL(@region_codes, '') = '' OR soh.province_code IN (SELECT province_code FROM tbl_mst_region WHERE dbo.fn_shw_in_list(region_code, @region_codes) = 1))
    GROUP BY soh.loc_code, soh.loc_name
    HAVING ISNULL(@limit, 0) = 0 OR SUM(soh.qty) <= @limit
    ORDER BY soh.loc_code
GO

-- For the provinces listed (nokiaDailySalesProvince)
CREATE PROCEDURE spr_shw_daile_nokia_sales_by_province
    @fromDate varchar(20),
    @toDate varchar(20),
    @discard varchar(1) = 'N',
    @brand_code varchar(20),
    @cat_code varchar(20),
    @province_codes varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT CONVERT(varchar(10), trn_dt, 101) AS dt, loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code = @brand_code AND cat_code = @cat_code
      AND dbo.fn_shw_in_list(province_code, @province_codes) = 1
    GROUP BY CONVERT(varchar(10), trn_dt, 101), loc_code, loc_name
    HAVING ISNULL(@discard, 'N') <> 'Y' OR SUM(qty) <> 0
    ORDER BY CONVERT(varchar(10), trn_dt, 101), loc_code
GO

-- For the provinces listed (nokiaDailyStocksProvince)
CREATE PROCEDURE spr_shw_daile_nokia_stk_by_province
    @fromDate varchar(20),
    @toDate varchar(20),
    @limit int = 0,
    @brand_code varchar(20),
    @cat_code varchar(20),
    @province_codes varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT soh.loc_code, soh.loc_name, SUM(soh.qty) AS qty,
           ISNULL((SELECT SUM(sales.qty) FROM view_shw_sales_lines sales
                   WHERE sales.loc_code = soh.loc_code AND sales.brand_code = @brand_code AND sales.cat_code = @cat_code
                     AND sales.trn_dt >= CONVERT(datetime, @fromDate)
                     AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))), 0) AS sold_qty
    FROM view_shw_stock_lines soh
    WHERE soh.brand_code = @brand_code AND soh.cat_code = @cat_code
      AND dbo.fn_shw_in_list(soh.province_code, @province_codes) = 1
    GROUP BY soh.loc_code, soh.loc_name
    HAVING ISNULL(@limit, 0) = 0 OR SUM(soh.qty) <= @limit
    ORDER BY soh.loc_code
GO

-- Own shops only (nokiaDailySalesOnlyZenvatra)
CREATE PROCEDURE spr_shw_daile_nokia_sales_only_zenvatra
    @fromDate varchar(20),
    @toDate varchar(20),
    @discard varchar(1) = 'N',
    @brand_code varchar(20),
    @cat_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT CONVERT(varchar(10), trn_dt, 101) AS dt, loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code = @brand_code AND cat_code = @cat_code
      AND loc_type = 'S'
    GROUP BY CONVERT(varchar(10), trn_dt, 101), loc_code, loc_name
    HAVING ISNULL(@discard, 'N') <> 'Y' OR SUM(qty) <> 0
    ORDER BY CONVERT(varchar(10), trn_dt, 101), loc_code
GO

-- Own shops and the store @store (nokiaDailySalesOnlyZenvatra2008WithMainStore)
CREATE PROCEDURE spr_shw_daile_nokia_sales_only_zenvatraWithMainStore
    @fromDate varchar(20),
    @toDate varchar(20),
    @discard varchar(1) = 'N',
    @brand_code varchar(20),
    @cat_code varchar(20),
    @store varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT CONVERT(varchar(10), trn_dt, 101) AS dt, loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND brand_code = @brand_code AND cat_code = @cat_code
      AND (loc_type = 'S' OR loc_code = @store)
    GROUP BY CONVERT(varchar(10), trn_dt, 101), loc_code, loc_name
    HAVING ISNULL(@discard, 'N') <> 'Y' OR SUM(qty) <> 0
    ORDER BY CONVERT(varchar(10), trn_dt, 101), loc_code
GO

-- Own shops only (nokiaDailyStocksOnlyZenvatra)
CREATE PROCEDURE spr_shw_daile_nokia_stk_only_zenvatra
    @fromDate varchar(20),
    @toDate varchar(20),
    @limit int = 0,
    @brand_code varchar(20),
    @cat_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT soh.loc_code, soh.loc_name, SUM(soh.qty) AS qty,
           ISNULL((SELECT SUM(sales.qty) FROM view_shw_sales_lines sales
                   WHERE sales.loc_code = soh.loc_code AND sales.brand_code = @brand_code AND sales.cat_code = @cat_code
                     AND sales.trn_dt >= CONVERT(datetime, @fromDate)
                     AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))), 0) AS sold_qty
    FROM view_shw_stock_lines soh
    WHERE soh.brand_code = @brand_code AND soh.cat_code = @cat_code
      AND soh.loc_type = 'S'
    GROUP BY soh.loc_code, soh.loc_name
    HAVING ISNULL(@limit, 0) = 0 OR SUM(soh.qty) <= @limit
    ORDER BY soh.loc_code
GO

-- Own shops and the store @store (nokiaDailyStocksOnlyZenvatra2008WithStore)
CREATE PROCEDURE spr_shw_daile_nokia_stk_only_zenvatraWithStore
    @fromDate varchar(20),
    @toDate varchar(20),
    @limit int = 0,
    @brand_code varchar(20),
    @cat_code varchar(20),
    @store varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT soh.loc_code, soh.loc_name, SUM(soh.qty) AS qty,
           ISNULL((SELECT SUM(sales.qty) FROM view_shw_sales_lines sales
                   WHERE sales.loc_code = soh.loc_code AND sales.brand_code = @brand_code AND sales.cat_code = @cat_code
                     AND sales.trn_dt >= CONVERT(datetime, @fromDate)
                     AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))), 0) AS sold_qty
    FROM view_shw_stock_lines soh
    WHERE soh.brand_code = @brand_code AND soh.cat_code = @cat_code
      AND (soh.loc_type = 'S' OR soh.loc_code = @store)
    GROUP BY soh.loc_code, soh.loc_name
    HAVING ISNULL(@limit, 0) = 0 OR SUM(soh.qty) <= @limit
    ORDER BY soh.loc_code
GO

-- Per province of the regions listed: brand and category on hand and sold in the range
-- (nokiaDailyGenStocksregional)
CREATE PROCEDURE spr_gen_daile_nokia_stocks_by_region
    @fromDate varchar(20),
    @toDate varchar(20),
    @brand_code varchar(20),
    @cat_code varchar(20),
    @region_codes varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT soh.province_code, soh.province_name, SUM(soh.qty) AS qty,
           ISNULL((SELECT SUM(sales.qty) FROM view_shw_sales_lines sales
                   WHERE sales.province_code = soh.province_code AND sales.brand_code = @brand_code AND sales.cat_code = @cat_code
                     AND sales.trn_dt >= CONVERT(datetime, @fromDate)
                     AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))), 0) AS sold_qty
    FROM view_shw_stock_lines soh
    WHERE soh.brand_code = @brand_code AND soh.cat_code = @cat_code
      AND (ISNULL(@region_codes, '') = '' OR soh.province_code IN (SELECT province_code FROM tbl_mst_region WHERE dbo.fn_shw_in_list(region_code, @region_codes) = 1))
    GROUP BY soh.province_code, soh.province_name
    ORDER BY soh.province_code
GO

-- Per item and province of the regions listed: on hand and sold in the range (nokiaDailygenregional)
CREATE PROCEDURE spr_gen_daile_nokia_stk_by_region
    @fromDate varchar(20),
    @toDate varchar(20),
    @brand_code varchar(20),
    @cat_code varchar(20),
    @region_codes varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT soh.stk_code, soh.stk_desc, soh.province_code, SUM(soh.qty) AS qty,
           ISNULL((SELECT SUM(sales.qty) FROM view_shw_sales_lines sales
                   WHERE sales.province_code = soh.province_code AND sales.stk_code = soh.stk_code
                     AND sales.trn_dt >= CONVERT(datetime, @fromDate)
                     AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))), 0) AS sold_qty
    FROM view_shw_stock_lines soh
    WHERE soh.brand_code = @brand_code AND soh.cat_code = @cat_code
      AND (ISNULL(@region_codes, '') = '' OR soh.province_code IN (SELECT province_code FROM tbl_mst_region WHERE dbo.fn_shw_in_list(region_code, @region_codes) = 1))
    GROUP BY soh.stk_code, soh.stk_desc, soh.province_code
    ORDER BY soh.stk_code, soh.province_code
GO

-- J26 Quantity snapshots: stock on hand now, per model or per brand -----------------------------

-- Every location (spr_get_qty_by_model_code2008)
CREATE PROCEDURE spr_get_qty_by_model_code
AS
    SET NOCOUNT ON
    SELECT model_code, SUM(qty) AS qty FROM view_shw_stock_lines
    WHERE model_code IS NOT NULL GROUP BY model_code ORDER BY model_code
GO

-- Transit locations
CREATE PROCEDURE spr_get_qty_by_model_code_transit
AS
    SET NOCOUNT ON
    SELECT model_code, SUM(qty) AS qty FROM view_shw_stock_lines
    WHERE model_code IS NOT NULL AND loc_type = 'T' GROUP BY model_code ORDER BY model_code
GO

-- Workshops
CREATE PROCEDURE spr_get_qty_by_model_code_OnService
AS
    SET NOCOUNT ON
    SELECT model_code, SUM(qty) AS qty FROM view_shw_stock_lines
    WHERE model_code IS NOT NULL AND loc_type = 'W' GROUP BY model_code ORDER BY model_code
GO

-- The main store
CREATE PROCEDURE spr_get_qty_by_model_code_mainStore
AS
    SET NOCOUNT ON
    SELECT model_code, SUM(qty) AS qty FROM view_shw_stock_lines
    WHERE model_code IS NOT NULL AND loc_type = 'G' AND loc_type2 = 'M' GROUP BY model_code ORDER BY model_code
GO

CREATE PROCEDURE spr_get_qty_by_brand_mainStore
AS
    SET NOCOUNT ON
    SELECT brand_code, SUM(qty) AS qty FROM view_shw_stock_lines
    WHERE brand_code IS NOT NULL AND loc_type = 'G' AND loc_type2 = 'M' GROUP BY brand_code ORDER BY brand_code
GO

CREATE PROCEDURE spr_get_qty_by_brand_transit
AS
    SET NOCOUNT ON
    SELECT brand_code, SUM(qty) AS qty FROM view_shw_stock_lines
    WHERE brand_code IS NOT NULL AND loc_type = 'T' GROUP BY brand_code ORDER BY brand_code
GO

CREATE PROCEDURE spr_get_qty_by_brand_OnService
AS
    SET NOCOUNT ON
    SELECT brand_code, SUM(qty) AS qty FROM view_shw_stock_lines
    WHERE brand_code IS NOT NULL AND loc_type = 'W' GROUP BY brand_code ORDER BY brand_code
GO

-- Per brand and showroom
CREATE PROCEDURE spr_get_qty_by_brand_Locations
AS
    SET NOCOUNT ON
    SELECT brand_code, loc_code, loc_name, SUM(qty) AS qty FROM view_shw_stock_lines
    WHERE brand_code IS NOT NULL AND loc_type = 'S' GROUP BY brand_code, loc_code, loc_name ORDER BY brand_code, loc_code
GO

-- J27 Accessories sales: net sales of the items in tbl_model_acc -------------------------------

-- Matrix cells per item and location (accSalesDetails)
CREATE PROCEDURE spr_shw_sold_acc_stk_qty
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT stk_code, stk_desc, loc_code, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND stk_code IN (SELECT stk_code FROM tbl_model_acc)
    GROUP BY stk_code, stk_desc, loc_code
    ORDER BY stk_code, loc_code
GO

-- Matrix columns (accSoldLocs)
CREATE PROCEDURE spr_shw_sold_acc_loc
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND stk_code IN (SELECT stk_code FROM tbl_model_acc)
    GROUP BY loc_code, loc_name
    ORDER BY loc_code
GO

-- Per showroom; @isAll 'Y' takes every location instead (AccShowroomsSales)
CREATE PROCEDURE spr_shw_Showrooms_Acc_Sales
    @fromDate varchar(20),
    @toDate varchar(20),
    @isAll varchar(1) = 'N'
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND stk_code IN (SELECT stk_code FROM tbl_model_acc)
      AND (@isAll = 'Y' OR loc_type = 'S')
    GROUP BY loc_code, loc_name
    ORDER BY loc_code
GO

-- Per location group (loc_type2), optionally for one category and brand (AccLocationGroupingSales)
CREATE PROCEDURE spr_shw_locationGrouping_Acc_Sales
    @fromDate varchar(20),
    @toDate varchar(20),
    @cat varchar(20) = NULL,
    @brand varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT loc_type2, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND stk_code IN (SELECT stk_code FROM tbl_model_acc)
      AND (ISNULL(@cat, '') = '' OR cat_code = @cat)
      AND (ISNULL(@brand, '') = '' OR brand_code = @brand)
    GROUP BY loc_type2
    ORDER BY loc_type2
GO

-- Per showroom and item (AccShopsSales)
CREATE PROCEDURE spr_shw_shops_Acc_Sales
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, stk_code, stk_desc, SUM(qty) AS qty, SUM(amount) AS amount
    FROM view_shw_sales_lines
    WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND stk_code IN (SELECT stk_code FROM tbl_model_acc) AND loc_type = 'S'
    GROUP BY loc_code, loc_name, stk_code, stk_desc
    ORDER BY loc_code, stk_code
GO

-- J29 Coupons ---------------------------------------------------------------------------------

-- Coupons sold in the range, per selling location (soldCoupons)
CREATE PROCEDURE spr_shw_sold_coupons
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT c.sold_loc_code AS loc_code, l.loc_name, COUNT(*) AS coupons, SUM(c.coupon_amount) AS amount
    FROM tbl_sal_coupon c LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = c.sold_loc_code)
    WHERE c.sold_dt >= CONVERT(datetime, @fromDate) AND c.sold_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
    GROUP BY c.sold_loc_code, l.loc_name
    ORDER BY c.sold_loc_code
GO

-- Coupons sold in the range and since exchanged, per exchanging location (exchangedCoupons)
CREATE PROCEDURE spr_shw_ex_coupons
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT c.ex_loc_code AS loc_code, l.loc_name, COUNT(*) AS coupons, SUM(c.coupon_amount) AS amount
    FROM tbl_sal_coupon c LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = c.ex_loc_code)
    WHERE c.sold_dt >= CONVERT(datetime, @fromDate) AND c.sold_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND ISNULL(c.ex_loc_code, '') <> ''
    GROUP BY c.ex_loc_code, l.loc_name
    ORDER BY c.ex_loc_code
GO

-- J30 Product-line inventory: on hand now and sold in the range, per location ------------------

-- Lines SE (brand SE), IPHONE (models named iPhone) and MOBILES (other items with a model)
-- (SEIphoneStockOnHand)
CREATE PROCEDURE spr_gen_inventory_SE_Iphone_Mobiles
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT l.loc_code, l.loc_name,
           CASE WHEN m.brand_code = 'SE' THEN 'SE' WHEN m.model_desc LIKE '%iphone%' THEN 'IPHONE' ELSE 'MOBILES' END AS line,
           ISNULL(SUM(soh.qty), 0) AS qty,
           ISNULL(SUM(sold.qty), 0) AS sold_qty
    FROM (SELECT loc_code, stk_code, SUM(qty) AS qty FROM tbl_gen_stock_on_hand GROUP BY loc_code, stk_code) soh
         INNER JOIN tbl_mst_location l ON (l.loc_code = soh.loc_code)
         INNER JOIN tbl_mst_stock s ON (s.stk_code = soh.stk_code)
         INNER JOIN tbl_mst_model m ON (m.model_code = s.model_code)
         LEFT OUTER JOIN (SELECT loc_code, stk_code, SUM(qty) AS qty FROM view_shw_sales_lines
                          WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
                          GROUP BY loc_code, stk_code) sold ON (sold.loc_code = soh.loc_code AND sold.stk_code = soh.stk_code)
    GROUP BY l.loc_code, l.loc_name,
             CASE WHEN m.brand_code = 'SE' THEN 'SE' WHEN m.model_desc LIKE '%iphone%' THEN 'IPHONE' ELSE 'MOBILES' END
    ORDER BY l.loc_code, 3
GO

-- Items of the gaming categories (description containing "gam") (GammingStockOnHand)
CREATE PROCEDURE spr_gen_inventory_Gamming
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT soh.loc_code, soh.loc_name, soh.stk_code, soh.stk_desc, SUM(soh.qty) AS qty,
           ISNULL((SELECT SUM(sales.qty) FROM view_shw_sales_lines sales
                   WHERE sales.loc_code = soh.loc_code AND sales.stk_code = soh.stk_code
                     AND sales.trn_dt >= CONVERT(datetime, @fromDate)
                     AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))), 0) AS sold_qty
    FROM view_shw_stock_lines soh INNER JOIN tbl_gen_category c ON (c.cat_code = soh.cat_code)
    WHERE c.cat_desc LIKE '%gam%'
    GROUP BY soh.loc_code, soh.loc_name, soh.stk_code, soh.stk_desc
    ORDER BY soh.loc_code, soh.stk_code
GO

-- J31 Device pure profit ----------------------------------------------------------------------

-- Sold serials with their sale amount, cost (the item's gp_price) and profit. @searchBy 'S' finds
-- one serial (@mobile_slno); otherwise the sales from @dateFrom to @toDate at @loc_code ('' for
-- every location) (devicePureProfit)
CREATE PROCEDURE spr_pure_profit
    @mobile_slno varchar(30) = NULL,
    @searchBy varchar(1) = NULL,
    @dateFrom varchar(20) = NULL,
    @toDate varchar(20) = NULL,
    @loc_code varchar(20) = NULL
AS
    SET NOCOUNT ON
    SELECT d.mobile_slno, h.inv_no, h.trn_dt, h.loc_code, d.stk_code, s.stk_desc,
           d.final_price, ISNULL(s.gp_price, 0) AS cost, ISNULL(d.final_price, 0) - ISNULL(s.gp_price, 0) AS profit
    FROM tbl_sal_invoice_hdr h
         INNER JOIN tbl_sal_invoice_det d ON (d.inv_no = h.inv_no)
         INNER JOIN tbl_mst_stock s ON (s.stk_code = d.stk_code)
    WHERE ISNULL(d.mobile_slno, '') <> ''
      AND ((@searchBy = 'S' AND d.mobile_slno = @mobile_slno)
        OR (ISNULL(@searchBy, '') <> 'S'
            AND h.trn_dt >= CONVERT(datetime, @dateFrom) AND h.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
            AND (ISNULL(@loc_code, '') = '' OR h.loc_code = @loc_code)))
    ORDER BY h.trn_dt, d.mobile_slno
GO

-- J32 Field visits and customer sales ---------------------------------------------------------
-- A salesman's branch is that of the province of his location; a customer's region is
-- tbl_mst_customer.region_code.

-- Per salesman: visits, customers visited, first and last visit; for the salesmen listed in
-- @user_code (visitsDurs) or those of the branches in @branches (visitsDurs2008)
CREATE PROCEDURE spr_shw_Visits_Durs
    @fromDate varchar(20),
    @toDate varchar(20),
    @branches varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT v.user_code, u.user_name, COUNT(*) AS visits, COUNT(DISTINCT v.custm_code) AS customers,
           MIN(v.visit_dt) AS first_visit, MAX(v.visit_dt) AS last_visit
    FROM tbl_sal_visit v
         INNER JOIN tbl_mst_user u ON (u.user_code = v.user_code)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = u.loc_code)
         LEFT OUTER JOIN tbl_mst_province p ON (p.province_code = l.province_code)
    WHERE v.visit_dt >= CONVERT(datetime, @fromDate) AND v.visit_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND dbo.fn_shw_in_list(p.branch_code, @branches) = 1
    GROUP BY v.user_code, u.user_name
    ORDER BY v.user_code
GO

-- Per salesman and day: visits and customers visited, for the branches listed (visitsDursSegma)
CREATE PROCEDURE spr_shw_visits_durs_segma
    @fromDate varchar(20),
    @toDate varchar(20),
    @branches varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT v.user_code, u.user_name, CONVERT(varchar(10), v.visit_dt, 101) AS dt,
           COUNT(*) AS visits, COUNT(DISTINCT v.custm_code) AS customers
    FROM tbl_sal_visit v
         INNER JOIN tbl_mst_user u ON (u.user_code = v.user_code)
         LEFT OUTER JOIN tbl_mst_location l ON (l.loc_code = u.loc_code)
         LEFT OUTER JOIN tbl_mst_province p ON (p.province_code = l.province_code)
    WHERE v.visit_dt >= CONVERT(datetime, @fromDate) AND v.visit_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND dbo.fn_shw_in_list(p.branch_code, @branches) = 1
    GROUP BY v.user_code, u.user_name, CONVERT(varchar(10), v.visit_dt, 101)
    ORDER BY v.user_code, CONVERT(varchar(10), v.visit_dt, 101)
GO

-- Per customer of the regions listed: visits and net sales in the range (visitsSalesWatch)
CREATE PROCEDURE spr_shw_visits_sales_watch
    @fromDate varchar(20),
    @toDate varchar(20),
    @regions varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT c.custm_code, c.custm_name, c.region_code,
           (SELECT COUNT(*) FROM tbl_sal_visit v WHERE v.custm_code = c.custm_code
              AND v.visit_dt >= CONVERT(datetime, @fromDate) AND v.visit_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))) AS visits,
           ISNULL((SELECT SUM(sales.amount) FROM view_shw_sales_lines sales WHERE sales.custm_code = c.custm_code
              AND sales.trn_dt >= CONVERT(datetime, @fromDate) AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))), 0) AS amount
    FROM tbl_mst_customer c
    WHERE dbo.fn_shw_in_list(c.region_code, @regions) = 1
      AND (c.custm_code IN (SELECT custm_code FROM tbl_sal_visit
                            WHERE visit_dt >= CONVERT(datetime, @fromDate) AND visit_dt < DATEADD(day, 1, CONVERT(datetime, @toDate)))
        OR c.custm_code IN (SELECT custm_code FROM tbl_sal_invoice_hdr
                            WHERE trn_dt >= CONVERT(datetime, @fromDate) AND trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))))
    ORDER BY c.custm_code
GO

-- Per region listed: customers who bought, invoices and net sales (visitsSalesStatistics)
CREATE PROCEDURE spr_customer_sales_statistics
    @fromDate varchar(20),
    @toDate varchar(20),
    @regions varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT c.region_code, r.region_name, COUNT(DISTINCT sales.custm_code) AS customers,
           COUNT(DISTINCT sales.inv_no) AS invoices, SUM(sales.qty) AS qty, SUM(sales.amount) AS amount
    FROM view_shw_sales_lines sales
         INNER JOIN tbl_mst_customer c ON (c.custm_code = sales.custm_code)
         LEFT OUTER JOIN tbl_mst_region r ON (r.region_code = c.region_code)
    WHERE sales.trn_dt >= CONVERT(datetime, @fromDate) AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND dbo.fn_shw_in_list(c.region_code, @regions) = 1
    GROUP BY c.region_code, r.region_name
    ORDER BY c.region_code
GO

-- Per customer of the regions listed and item: net sales (visitsSalesDetails)
CREATE PROCEDURE spr_customer_sales_details
    @fromDate varchar(20),
    @toDate varchar(20),
    @regions varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT c.region_code, c.custm_code, c.custm_name, sales.stk_code, sales.stk_desc,
           SUM(sales.qty) AS qty, SUM(sales.amount) AS amount
    FROM view_shw_sales_lines sales INNER JOIN tbl_mst_customer c ON (c.custm_code = sales.custm_code)
    WHERE sales.trn_dt >= CONVERT(datetime, @fromDate) AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND dbo.fn_shw_in_list(c.region_code, @regions) = 1
    GROUP BY c.region_code, c.custm_code, c.custm_name, sales.stk_code, sales.stk_desc
    ORDER BY c.region_code, c.custm_code, sales.stk_code
GO

-- J33 Branch monthly sales, credit wholesales, salesmen stocks ---------------------------------

-- Net sales per branch of the branches listed, year and month (monthlySales)
CREATE PROCEDURE spr_shw_month_sales
    @fromDate varchar(20),
    @toDate varchar(20),
    @branches varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT p.branch_code, b.branch_name, YEAR(sales.trn_dt) AS yr, MONTH(sales.trn_dt) AS mon,
           SUM(sales.qty) AS qty, SUM(sales.amount) AS amount
    FROM view_shw_sales_lines sales
         INNER JOIN tbl_mst_province p ON (p.province_code = sales.province_code)
         LEFT OUTER JOIN tbl_mst_branch b ON (b.branch_code = p.branch_code)
    WHERE sales.trn_dt >= CONVERT(datetime, @fromDate) AND sales.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate))
      AND dbo.fn_shw_in_list(p.branch_code, @branches) = 1
    GROUP BY p.branch_code, b.branch_name, YEAR(sales.trn_dt), MONTH(sales.trn_dt)
    ORDER BY p.branch_code, YEAR(sales.trn_dt), MONTH(sales.trn_dt)
GO

-- Sales invoices on credit (pmt_mode 'CREDIT') at the locations listed, with what is still owed
-- (creditWholesales)
CREATE PROCEDURE spr_shw_credit_wholesales
    @locations varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT h.inv_no, h.trn_dt, h.loc_code, h.custm_code, c.custm_name, h.total_final_price,
           ISNULL(h.pmt_amt, 0) AS pmt_amt, ISNULL(h.total_final_price, 0) - ISNULL(h.pmt_amt, 0) AS balance
    FROM tbl_sal_invoice_hdr h LEFT OUTER JOIN tbl_mst_customer c ON (c.custm_code = h.custm_code)
    WHERE h.pmt_mode = 'CREDIT' AND dbo.fn_shw_in_list(h.loc_code, @locations) = 1
    ORDER BY h.loc_code, h.trn_dt
GO

-- Stock on hand at the salesmen's locations listed (salesmenStocks)
CREATE PROCEDURE spr_shw_salesmen_stocks
    @locations varchar(4000) = NULL
AS
    SET NOCOUNT ON
    SELECT loc_code, loc_name, stk_code, stk_desc, SUM(qty) AS qty
    FROM view_shw_stock_lines
    WHERE dbo.fn_shw_in_list(loc_code, @locations) = 1
    GROUP BY loc_code, loc_name, stk_code, stk_desc
    HAVING SUM(qty) <> 0
    ORDER BY loc_code, stk_code
GO
