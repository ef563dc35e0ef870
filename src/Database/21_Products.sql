-- Product, stock and price masters: category and brand pick-lists, ESD / service tools and their
-- issue, models, stock items and their prices, price lists, repair charges, e-mail notification,
-- CCT references, tools and equipment, FCC stock import, promotions, loyalty percentages and the
-- transaction export status.

-- Repair charges per model: labour (spr_get_labour_charge_2) and software (spr_ser_software)
CREATE TABLE dbo.tbl_ser_model_charge (
    model_code varchar(20) NOT NULL,
    labour_charge decimal(18,3) NULL,
    software_charge decimal(18,3) NULL,
    CONSTRAINT PK_tbl_ser_model_charge PRIMARY KEY (model_code)
)
GO

-- The previous CCT references, kept by spr_BackUp_tbl_ser_cct_ref for spr_Restore_tbl_ser_cct_ref
CREATE TABLE dbo.tbl_ser_cct_ref_backup (
    model_code varchar(20) NULL,
    stk_code varchar(35) NULL,
    cct_ref varchar(30) NULL,
    cct_desc varchar(500) NULL,
    repair_module varchar(30) NULL,
    ser_code varchar(20) NULL,
    ser_level varchar(20) NULL,
    created_dt datetime NULL
)
GO

-- Messages handed to sp_SQLNotify; the mail itself is not sent from here
CREATE TABLE dbo.tbl_sql_notify (
    notify_id int IDENTITY(1,1) NOT NULL,
    mail_from varchar(100) NULL,
    mail_to varchar(500) NULL,
    subject varchar(500) NULL,
    body varchar(max) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_sql_notify PRIMARY KEY (notify_id)
)
GO

-- Who holds an issued ESD / service tool, and who took it back
ALTER TABLE dbo.tbl_mst_esd_issue ADD issued_to varchar(20) NULL
GO
ALTER TABLE dbo.tbl_mst_esd_issue ADD loc_code varchar(20) NULL
GO
ALTER TABLE dbo.tbl_mst_esd_issue ADD issued_by varchar(20) NULL
GO
ALTER TABLE dbo.tbl_mst_esd_issue ADD ret_dam_dt datetime NULL
GO
ALTER TABLE dbo.tbl_mst_esd_issue ADD ret_dam_by varchar(20) NULL
GO

-- ---------------------------------------------------------------------------------------------
-- Category and brand pick-lists (clsGenCategoryHandler, clsMstBrand)

CREATE PROCEDURE spr_gen_Categories
AS
    SELECT cat_code, cat_desc FROM tbl_gen_category ORDER BY cat_code
GO

CREATE PROCEDURE spr_mst_brands
AS
    SELECT brand_code, brand_name FROM tbl_mst_brand ORDER BY brand_code
GO

-- ---------------------------------------------------------------------------------------------
-- ESD / service tool master (clsEsdToolsMasterHandler)

CREATE PROCEDURE spr_Insert_tbl_mst_esd_tools
    @esd_tool_no varchar(30),
    @tool_type varchar(10),
    @esd_tool_desc varchar(500),
    @model varchar(100),
    @info_product varchar(100),
    @remarks varchar(500),
    @total_qty int,
    @created_by varchar(20),
    @created_dt datetime,
    @upd_by varchar(20),
    @upd_dt datetime
AS
    INSERT INTO tbl_mst_esd_tools (esd_tool_no, tool_type, esd_tool_desc, model, info_product, remarks,
        total_qty, alloc_qty, damaged_qty, created_by, created_dt, upd_by, upd_dt)
    VALUES (@esd_tool_no, @tool_type, @esd_tool_desc, @model, @info_product, @remarks,
        @total_qty, 0, 0, @created_by, @created_dt, @upd_by, @upd_dt)
GO

CREATE PROCEDURE spr_Update_tbl_mst_esd_tools
    @esd_tool_no varchar(30),
    @tool_type varchar(10),
    @esd_tool_desc varchar(500),
    @model varchar(100),
    @info_product varchar(100),
    @remarks varchar(500),
    @total_qty int,
    @upd_by varchar(20),
    @upd_dt datetime
AS
    UPDATE tbl_mst_esd_tools
    SET esd_tool_desc = @esd_tool_desc, model = @model, info_product = @info_product, remarks = @remarks,
        total_qty = @total_qty, upd_by = @upd_by, upd_dt = @upd_dt
    WHERE esd_tool_no = @esd_tool_no AND tool_type = @tool_type
GO

CREATE PROCEDURE spr_Delete_tbl_mst_esd_tools
    @esd_tool_no varchar(30),
    @tool_type varchar(10)
AS
    DELETE FROM tbl_mst_esd_tools WHERE esd_tool_no = @esd_tool_no AND tool_type = @tool_type
GO

-- ---------------------------------------------------------------------------------------------
-- ESD / service tool issue, return and damage (clsEsdToolsMasterHandler.listESDAlloc,
-- clsEsdToolsTransHandler). Item codes, tool numbers, types, selections and remarks come as
-- comma-separated lists; tool type 'E' is an ESD tool, which one technician holds at a time.

-- Issued tools, filtered by each argument that is not empty; dates are dd/mm/yyyy
CREATE PROCEDURE spr_EsdAlloc
    @tool_type varchar(10) = '',
    @ret_dam_flag varchar(1) = '',
    @esd_tool_no varchar(30) = '',
    @esd_tool_desc varchar(500) = '',
    @issued_to varchar(20) = '',
    @from_dt varchar(10) = '',
    @to_dt varchar(10) = '',
    @strTech varchar(20) = ''
AS
    SELECT ESDI.line_no, ESDI.esd_tool_no, ESDI.tool_type, ESDT.esd_tool_desc, ESDI.issued_to, ESDI.loc_code,
        ESDI.issue_dt, isnull(ESDI.ret_dam_flag, '') AS ret_dam_flag, ESDI.ret_dam_dt, isnull(ESDI.remarks, '') AS remarks
    FROM tbl_mst_esd_issue ESDI
    INNER JOIN tbl_mst_esd_tools ESDT ON ESDT.esd_tool_no = ESDI.esd_tool_no AND ESDT.tool_type = ESDI.tool_type
    WHERE (@tool_type = '' OR ESDI.tool_type = @tool_type)
      AND (@ret_dam_flag = '' OR isnull(ESDI.ret_dam_flag, '') = @ret_dam_flag)
      AND (@esd_tool_no = '' OR ESDI.esd_tool_no = @esd_tool_no)
      AND (@esd_tool_desc = '' OR ESDT.esd_tool_desc LIKE '%' + @esd_tool_desc + '%')
      AND (@issued_to = '' OR ESDI.issued_to = @issued_to)
      AND (@strTech = '' OR ESDI.issued_to = @strTech)
      AND (@from_dt = '' OR ESDI.issue_dt >= convert(datetime, @from_dt, 103))
      AND (@to_dt = '' OR ESDI.issue_dt < dateadd(day, 1, convert(datetime, @to_dt, 103)))
    ORDER BY ESDI.line_no
GO

-- Each item code of the list comes back followed by *no (no such tool of this type), *error (an
-- ESD tool another technician holds) or *qty (not enough left to issue); a good one alone
CREATE PROCEDURE spr_Validate_esdtool_issue_data
    @strItemCodes varchar(6000),
    @strToolType varchar(10),
    @strItemCodesResult varchar(6000) OUTPUT
AS
    DECLARE @list varchar(6000), @items varchar(8000), @code varchar(30), @pos int, @wanted int, @free int
    SET @strItemCodesResult = ''
    -- every item between its own commas, to count how often each is asked for
    SET @items = ',' + replace(replace(@strItemCodes, ' ', ''), ',', ',,') + ','
    SET @list = @strItemCodes + ','
    WHILE len(@list) > 0
    BEGIN
        SET @pos = charindex(',', @list)
        SET @code = ltrim(rtrim(substring(@list, 1, @pos - 1)))
        SET @list = substring(@list, @pos + 1, 6000)
        IF @code <> ''
        BEGIN
            SET @wanted = (len(@items) - len(replace(@items, ',' + @code + ',', ''))) / (len(@code) + 2)
            IF NOT EXISTS (SELECT * FROM tbl_mst_esd_tools WHERE esd_tool_no = @code AND tool_type = @strToolType)
                SET @strItemCodesResult = @strItemCodesResult + @code + '*no,'
            ELSE IF @strToolType = 'E' AND EXISTS (SELECT * FROM tbl_mst_esd_issue WHERE esd_tool_no = @code AND tool_type = @strToolType AND isnull(ret_dam_flag, '') = '')
                SET @strItemCodesResult = @strItemCodesResult + @code + '*error,'
            ELSE
            BEGIN
                SELECT @free = isnull(total_qty, 0) - isnull(alloc_qty, 0) - isnull(damaged_qty, 0) FROM tbl_mst_esd_tools WHERE esd_tool_no = @code AND tool_type = @strToolType
                IF @free < @wanted
                    SET @strItemCodesResult = @strItemCodesResult + @code + '*qty,'
                ELSE
                    SET @strItemCodesResult = @strItemCodesResult + @code + ','
            END
        END
    END
GO

-- The tools of the list, for the preview of an issue
CREATE PROCEDURE spr_Get_esdtool_validate_data
    @strItemCodes varchar(6000)
AS
    SELECT esd_tool_no, tool_type, esd_tool_desc, isnull(model, '') AS model, isnull(info_product, '') AS info_product,
        isnull(total_qty, 0) - isnull(alloc_qty, 0) - isnull(damaged_qty, 0) AS avail_qty
    FROM tbl_mst_esd_tools
    WHERE ',' + @strItemCodes + ',' LIKE '%,' + esd_tool_no + ',%'
    ORDER BY esd_tool_no
GO

-- Issues the listed tools to a technician when every one of them passes the validation;
-- the result is the validation's list either way
CREATE PROCEDURE spr_ESDToolIssue
    @strItemCodes varchar(6000),
    @strToolType varchar(10),
    @strTechnician varchar(20),
    @strLocCode varchar(20),
    @strUserCode varchar(20),
    @strItemCodesResult varchar(6000) OUTPUT
AS
    DECLARE @list varchar(6000), @code varchar(30), @pos int
    EXEC spr_Validate_esdtool_issue_data @strItemCodes, @strToolType, @strItemCodesResult OUTPUT
    IF charindex('*', @strItemCodesResult) > 0
        RETURN
    BEGIN TRANSACTION
    SET @list = @strItemCodes + ','
    WHILE len(@list) > 0
    BEGIN
        SET @pos = charindex(',', @list)
        SET @code = ltrim(rtrim(substring(@list, 1, @pos - 1)))
        SET @list = substring(@list, @pos + 1, 6000)
        IF @code <> ''
        BEGIN
            INSERT INTO tbl_mst_esd_issue (esd_tool_no, tool_type, issue_dt, remarks, ret_dam_flag, issued_to, loc_code, issued_by)
            VALUES (@code, @strToolType, getdate(), '', '', @strTechnician, @strLocCode, @strUserCode)
            UPDATE tbl_mst_esd_tools SET alloc_qty = isnull(alloc_qty, 0) + 1, upd_by = @strUserCode, upd_dt = getdate()
            WHERE esd_tool_no = @code AND tool_type = @strToolType
        END
    END
    COMMIT TRANSACTION
GO

-- Marks the selected ('Y') open issues of the listed tools returned ('R') or damaged ('D')
CREATE PROCEDURE spr_mst_esd_ret_dam
    @strRemarks varchar(6000),
    @strToolNos varchar(6000),
    @strToolTypes varchar(6000),
    @strSelects varchar(6000),
    @retdamType varchar(1),
    @updby varchar(20)
AS
    DECLARE @rems varchar(6000), @nos varchar(6000), @types varchar(6000), @sels varchar(6000)
    DECLARE @rem varchar(500), @no varchar(30), @type varchar(10), @sel varchar(1), @line int
    SET @rems = @strRemarks + ','
    SET @nos = @strToolNos + ','
    SET @types = @strToolTypes + ','
    SET @sels = @strSelects + ','
    BEGIN TRANSACTION
    WHILE len(@nos) > 0
    BEGIN
        SET @no = ltrim(rtrim(substring(@nos, 1, charindex(',', @nos) - 1)))
        SET @nos = substring(@nos, charindex(',', @nos) + 1, 6000)
        SET @type = ltrim(rtrim(substring(@types, 1, charindex(',', @types + ',') - 1)))
        SET @types = substring(@types, charindex(',', @types + ',') + 1, 6000)
        SET @sel = ltrim(rtrim(substring(@sels, 1, charindex(',', @sels + ',') - 1)))
        SET @sels = substring(@sels, charindex(',', @sels + ',') + 1, 6000)
        SET @rem = substring(@rems, 1, charindex(',', @rems + ',') - 1)
        SET @rems = substring(@rems, charindex(',', @rems + ',') + 1, 6000)
        IF @sel = 'Y' AND @no <> ''
        BEGIN
            SET @line = NULL
            SELECT @line = min(line_no) FROM tbl_mst_esd_issue
            WHERE esd_tool_no = @no AND tool_type = @type AND isnull(ret_dam_flag, '') = ''
            IF @line IS NOT NULL
            BEGIN
                UPDATE tbl_mst_esd_issue SET ret_dam_flag = @retdamType, remarks = @rem, ret_dam_dt = getdate(), ret_dam_by = @updby
                WHERE line_no = @line
                UPDATE tbl_mst_esd_tools
                SET alloc_qty = alloc_qty - 1,
                    damaged_qty = isnull(damaged_qty, 0) + CASE WHEN @retdamType = 'D' THEN 1 ELSE 0 END,
                    upd_by = @updby, upd_dt = getdate()
                WHERE esd_tool_no = @no AND tool_type = @type
            END
        END
    END
    COMMIT TRANSACTION
GO

-- ---------------------------------------------------------------------------------------------
-- Model master (clsModelMasterHandler)

CREATE PROCEDURE spr_Insert_tbl_mst_model
    @model_code varchar(20),
    @model_desc varchar(500),
    @model_cross_sel char(1),
    @prmt_code int,
    @stk_code1 varchar(35), @stk_code2 varchar(35), @stk_code3 varchar(35), @stk_code4 varchar(35), @stk_code5 varchar(35),
    @stk_code6 varchar(35), @stk_code7 varchar(35), @stk_code8 varchar(35), @stk_code9 varchar(35), @stk_code10 varchar(35),
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1),
    @created_by varchar(20),
    @created_dt datetime,
    @brand_code varchar(20),
    @profamily varchar(100)
AS
    INSERT INTO tbl_mst_model (model_code, model_desc, model_cross_sel, prmt_code, stk_code1, stk_code2, stk_code3, stk_code4,
        stk_code5, stk_code6, stk_code7, stk_code8, stk_code9, stk_code10, upd_by, upd_dt, active, created_by, created_dt,
        brand_code, profamily)
    VALUES (@model_code, @model_desc, @model_cross_sel, @prmt_code, @stk_code1, @stk_code2, @stk_code3, @stk_code4,
        @stk_code5, @stk_code6, @stk_code7, @stk_code8, @stk_code9, @stk_code10, @upd_by, @upd_dt, @active, @created_by, @created_dt,
        @brand_code, @profamily)
GO

CREATE PROCEDURE spr_Update_tbl_mst_model
    @model_code varchar(20),
    @model_desc varchar(500),
    @model_cross_sel char(1),
    @prmt_code int,
    @stk_code1 varchar(35), @stk_code2 varchar(35), @stk_code3 varchar(35), @stk_code4 varchar(35), @stk_code5 varchar(35),
    @stk_code6 varchar(35), @stk_code7 varchar(35), @stk_code8 varchar(35), @stk_code9 varchar(35), @stk_code10 varchar(35),
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1),
    @profamily varchar(100)
AS
    UPDATE tbl_mst_model
    SET model_desc = @model_desc, model_cross_sel = @model_cross_sel, prmt_code = @prmt_code,
        stk_code1 = @stk_code1, stk_code2 = @stk_code2, stk_code3 = @stk_code3, stk_code4 = @stk_code4, stk_code5 = @stk_code5,
        stk_code6 = @stk_code6, stk_code7 = @stk_code7, stk_code8 = @stk_code8, stk_code9 = @stk_code9, stk_code10 = @stk_code10,
        upd_by = @upd_by, upd_dt = @upd_dt, active = @active, profamily = @profamily
    WHERE model_code = @model_code
GO

-- @message: '547' (the foreign key conflict) when stock items still name the model, else '0'
CREATE PROCEDURE spr_Delete_tbl_mst_model
    @model_code varchar(20),
    @message varchar(10) OUTPUT
AS
    IF EXISTS (SELECT * FROM tbl_mst_stock WHERE model_code = @model_code)
    BEGIN
        SET @message = '547'
        RETURN
    END
    DELETE FROM tbl_mst_model WHERE model_code = @model_code
    SET @message = '0'
GO

-- The models a user type may see
CREATE PROCEDURE spr_getModelConstraints
    @strUserType varchar(20)
AS
    SELECT model_code FROM tbl_umt_usertype_model WHERE user_type = @strUserType ORDER BY model_code
GO

-- ---------------------------------------------------------------------------------------------
-- Stock master (clsStockMasterHandler). sel_price2 is the wholesale price (ws_price) and
-- sel_price3 the agent price (agent_price).

CREATE PROCEDURE spr_Insert_tbl_mst_stock
    @stk_code varchar(35),
    @stk_desc varchar(500),
    @cat_code varchar(20),
    @model_code varchar(20),
    @sel_price decimal(18,3),
    @prmt_code int,
    @gp_price decimal(18,3),
    @active char(1),
    @upd_by varchar(20),
    @upd_dt datetime,
    @status int,
    @created_by varchar(20),
    @created_dt datetime,
    @lty_per decimal(18,3),
    @sel_price2 decimal(18,3),
    @sel_price3 decimal(18,3),
    @source varchar(20),
    @shelf_price decimal(18,3)
AS
    INSERT INTO tbl_mst_stock (stk_code, stk_desc, cat_code, model_code, sel_price, prmt_code, gp_price, active, upd_by, upd_dt,
        status_code, created_by, created_dt, lty_per, ws_price, agent_price, source, shelf_price)
    VALUES (@stk_code, @stk_desc, @cat_code, @model_code, @sel_price, @prmt_code, @gp_price, @active, @upd_by, @upd_dt,
        @status, @created_by, @created_dt, @lty_per, @sel_price2, @sel_price3, @source, @shelf_price)
GO

-- With @AddToDollar = 1 the item's prices are also kept as its dollar prices
CREATE PROCEDURE spr_Insert_tbl_mst_stock_new
    @stk_code varchar(35),
    @stk_desc varchar(500),
    @cat_code varchar(20),
    @model_code varchar(20),
    @sel_price decimal(18,3),
    @prmt_code int,
    @gp_price decimal(18,3),
    @active char(1),
    @upd_by varchar(20),
    @upd_dt datetime,
    @status int,
    @created_by varchar(20),
    @created_dt datetime,
    @lty_per decimal(18,3),
    @sel_price2 decimal(18,3),
    @sel_price3 decimal(18,3),
    @source varchar(20),
    @shelf_price decimal(18,3),
    @shw_price2 decimal(18,3),
    @shw_price3 decimal(18,3),
    @ws_price2 decimal(18,3),
    @ws_price3 decimal(18,3),
    @AddToDollar int
AS
    INSERT INTO tbl_mst_stock (stk_code, stk_desc, cat_code, model_code, sel_price, prmt_code, gp_price, active, upd_by, upd_dt,
        status_code, created_by, created_dt, lty_per, ws_price, agent_price, source, shelf_price, shw_price2, shw_price3,
        ws_price2, ws_price3)
    VALUES (@stk_code, @stk_desc, @cat_code, @model_code, @sel_price, @prmt_code, @gp_price, @active, @upd_by, @upd_dt,
        @status, @created_by, @created_dt, @lty_per, @sel_price2, @sel_price3, @source, @shelf_price, @shw_price2, @shw_price3,
        @ws_price2, @ws_price3)
    IF @AddToDollar = 1
        INSERT INTO tbl_mst_stock_dollar (stk_code, stk_desc, model_code, sel_price, ws_price, agent_price, saving, shelf_price,
            shw_price2, shw_price3, ws_price2, ws_price3)
        VALUES (@stk_code, @stk_desc, @model_code, @sel_price, @sel_price2, @sel_price3, 0, @shelf_price,
            @shw_price2, @shw_price3, @ws_price2, @ws_price3)
GO

CREATE PROCEDURE spr_Update_tbl_mst_stock
    @stk_code varchar(35),
    @stk_desc varchar(500),
    @cat_code varchar(20),
    @model_code varchar(20),
    @sel_price decimal(18,3),
    @prmt_code int,
    @gp_price decimal(18,3),
    @active char(1),
    @upd_by varchar(20),
    @upd_dt datetime,
    @status int,
    @lty_per decimal(18,3),
    @sel_price2 decimal(18,3),
    @sel_price3 decimal(18,3),
    @shelf_price decimal(18,3)
AS
    UPDATE tbl_mst_stock
    SET stk_desc = @stk_desc, cat_code = @cat_code, model_code = @model_code, sel_price = @sel_price, prmt_code = @prmt_code,
        gp_price = @gp_price, active = @active, upd_by = @upd_by, upd_dt = @upd_dt, status_code = @status, lty_per = @lty_per,
        ws_price = @sel_price2, agent_price = @sel_price3, shelf_price = @shelf_price
    WHERE stk_code = @stk_code
GO

-- With @AddToDollar = 1 the item's dollar prices follow (added when it has none yet)
CREATE PROCEDURE spr_Update_tbl_mst_stock_new_SolveError
    @stk_code varchar(35),
    @stk_desc varchar(500),
    @cat_code varchar(20),
    @model_code varchar(20),
    @sel_price decimal(18,3),
    @prmt_code int,
    @gp_price decimal(18,3),
    @active char(1),
    @upd_by varchar(20),
    @upd_dt datetime,
    @status int,
    @lty_per decimal(18,3),
    @sel_price2 decimal(18,3),
    @sel_price3 decimal(18,3),
    @shelf_price decimal(18,3),
    @shw_price2 decimal(18,3),
    @shw_price3 decimal(18,3),
    @ws_price2 decimal(18,3),
    @ws_price3 decimal(18,3),
    @AddToDollar int
AS
    UPDATE tbl_mst_stock
    SET stk_desc = @stk_desc, cat_code = @cat_code, model_code = @model_code, sel_price = @sel_price, prmt_code = @prmt_code,
        gp_price = @gp_price, active = @active, upd_by = @upd_by, upd_dt = @upd_dt, status_code = @status, lty_per = @lty_per,
        ws_price = @sel_price2, agent_price = @sel_price3, shelf_price = @shelf_price, shw_price2 = @shw_price2,
        shw_price3 = @shw_price3, ws_price2 = @ws_price2, ws_price3 = @ws_price3
    WHERE stk_code = @stk_code
    IF @AddToDollar = 1
    BEGIN
        IF EXISTS (SELECT * FROM tbl_mst_stock_dollar WHERE stk_code = @stk_code)
            UPDATE tbl_mst_stock_dollar
            SET stk_desc = @stk_desc, model_code = @model_code, sel_price = @sel_price, ws_price = @sel_price2,
                agent_price = @sel_price3, shelf_price = @shelf_price, shw_price2 = @shw_price2, shw_price3 = @shw_price3,
                ws_price2 = @ws_price2, ws_price3 = @ws_price3
            WHERE stk_code = @stk_code
        ELSE
            INSERT INTO tbl_mst_stock_dollar (stk_code, stk_desc, model_code, sel_price, ws_price, agent_price, saving, shelf_price,
                shw_price2, shw_price3, ws_price2, ws_price3)
            VALUES (@stk_code, @stk_desc, @model_code, @sel_price, @sel_price2, @sel_price3, 0, @shelf_price,
                @shw_price2, @shw_price3, @ws_price2, @ws_price3)
    END
GO

-- An old model's discount, kept as the item's saving
CREATE PROCEDURE spr_Update_tbl_mst_stock_disc
    @stk_code varchar(35),
    @disc int
AS
    UPDATE tbl_mst_stock SET saving = @disc, upd_dt = getdate() WHERE stk_code = @stk_code
GO

-- @message: '547' (the foreign key conflict) when stock on hand or serial numbers still name the
-- item, else '0'
CREATE PROCEDURE spr_Delete_tbl_mst_stock
    @stk_code varchar(35),
    @message varchar(10) OUTPUT
AS
    IF EXISTS (SELECT * FROM tbl_gen_stock_on_hand WHERE stk_code = @stk_code)
       OR EXISTS (SELECT * FROM tbl_gen_warranty WHERE stk_code = @stk_code)
    BEGIN
        SET @message = '547'
        RETURN
    END
    DELETE FROM tbl_mst_stock WHERE stk_code = @stk_code
    SET @message = '0'
GO

-- ---------------------------------------------------------------------------------------------
-- Stock prices (clsStockMasterHandler). An empty @stk_code sets the prices of every item of
-- @model_code in category @cat_code.

CREATE PROCEDURE spr_Update_tbl_mst_stock_Prices
    @model_code varchar(20),
    @stk_code varchar(35),
    @cat_code varchar(20),
    @sel_price decimal(18,3),
    @sel_price2 decimal(18,3),
    @sel_price3 decimal(18,3),
    @saving decimal(18,3),
    @shelf_price decimal(18,3)
AS
    UPDATE tbl_mst_stock
    SET sel_price = @sel_price, ws_price = @sel_price2, agent_price = @sel_price3, saving = @saving, shelf_price = @shelf_price,
        upd_dt = getdate()
    WHERE stk_code = @stk_code OR (isnull(@stk_code, '') = '' AND model_code = @model_code AND cat_code = @cat_code)
GO

CREATE PROCEDURE spr_Update_tbl_mst_stock_Prices_New
    @model_code varchar(20),
    @stk_code varchar(35),
    @cat_code varchar(20),
    @sel_price decimal(18,3),
    @sel_price2 decimal(18,3),
    @sel_price3 decimal(18,3),
    @saving decimal(18,3),
    @shelf_price decimal(18,3),
    @shw_price2 decimal(18,3),
    @shw_price3 decimal(18,3),
    @ws_price decimal(18,3),
    @ws_price2 decimal(18,3),
    @ws_price3 decimal(18,3)
AS
    UPDATE tbl_mst_stock
    SET sel_price = @sel_price, ws_price = @ws_price, agent_price = @sel_price3, saving = @saving, shelf_price = @shelf_price,
        shw_price2 = @shw_price2, shw_price3 = @shw_price3, ws_price2 = @ws_price2, ws_price3 = @ws_price3, upd_dt = getdate()
    WHERE stk_code = @stk_code OR (isnull(@stk_code, '') = '' AND model_code = @model_code AND cat_code = @cat_code)
GO

-- The three dollar values clsStockMasterHandler.UpdateDollarValue overwrites
INSERT INTO tbl_dolar_value ([type], dolar_value) VALUES ('S', NULL)
GO

INSERT INTO tbl_dolar_value ([type], dolar_value) VALUES ('W', NULL)
GO

INSERT INTO tbl_dolar_value ([type], dolar_value) VALUES ('V', NULL)
GO

-- @IsDoll 'Y' (or '1'): the prices given are dollar prices; they are kept in tbl_mst_stock_dollar
-- and the item's own prices become them times the dollar value of their kind (S: showroom and
-- shelf, W: wholesale, V: agent). Otherwise as spr_Update_tbl_mst_stock_Prices_New.
-- @res: the number of stock items changed.
CREATE PROCEDURE spr_Update_tbl_mst_stock_Prices_dollar
    @model_code varchar(20),
    @stk_code varchar(35),
    @cat_code varchar(20),
    @sel_price decimal(18,3),
    @sel_price2 decimal(18,3),
    @sel_price3 decimal(18,3),
    @saving decimal(18,3),
    @shelf_price decimal(18,3),
    @shw_price2 decimal(18,3),
    @shw_price3 decimal(18,3),
    @ws_price decimal(18,3),
    @ws_price2 decimal(18,3),
    @ws_price3 decimal(18,3),
    @res int OUTPUT,
    @IsDoll varchar(5) = 'N'
AS
    DECLARE @s decimal(18,3), @w decimal(18,3), @v decimal(18,3)
    IF @IsDoll IN ('Y', '1')
    BEGIN
        IF isnull(@stk_code, '') <> '' AND NOT EXISTS (SELECT * FROM tbl_mst_stock_dollar WHERE stk_code = @stk_code)
            INSERT INTO tbl_mst_stock_dollar (stk_code, stk_desc, model_code)
            SELECT stk_code, stk_desc, model_code FROM tbl_mst_stock WHERE stk_code = @stk_code
        UPDATE tbl_mst_stock_dollar
        SET sel_price = @sel_price, ws_price = @ws_price, agent_price = @sel_price3, saving = @saving, shelf_price = @shelf_price,
            shw_price2 = @shw_price2, shw_price3 = @shw_price3, ws_price2 = @ws_price2, ws_price3 = @ws_price3
        WHERE stk_code = @stk_code OR (isnull(@stk_code, '') = '' AND model_code = @model_code)
        SELECT @s = dolar_value FROM tbl_dolar_value WHERE [type] = 'S'
        SELECT @w = dolar_value FROM tbl_dolar_value WHERE [type] = 'W'
        SELECT @v = dolar_value FROM tbl_dolar_value WHERE [type] = 'V'
        UPDATE tbl_mst_stock
        SET sel_price = @sel_price * @s, ws_price = @ws_price * @w, agent_price = @sel_price3 * @v, saving = @saving * @s,
            shelf_price = @shelf_price * @s, shw_price2 = @shw_price2 * @s, shw_price3 = @shw_price3 * @s,
            ws_price2 = @ws_price2 * @w, ws_price3 = @ws_price3 * @w, upd_dt = getdate()
        WHERE stk_code = @stk_code OR (isnull(@stk_code, '') = '' AND model_code = @model_code AND cat_code = @cat_code)
        SET @res = @@ROWCOUNT
    END
    ELSE
    BEGIN
        UPDATE tbl_mst_stock
        SET sel_price = @sel_price, ws_price = @ws_price, agent_price = @sel_price3, saving = @saving, shelf_price = @shelf_price,
            shw_price2 = @shw_price2, shw_price3 = @shw_price3, ws_price2 = @ws_price2, ws_price3 = @ws_price3, upd_dt = getdate()
        WHERE stk_code = @stk_code OR (isnull(@stk_code, '') = '' AND model_code = @model_code AND cat_code = @cat_code)
        SET @res = @@ROWCOUNT
    END
GO

-- ---------------------------------------------------------------------------------------------
-- Price lists (clsStockMasterHandler): the active items of a category, narrowed to a brand and a
-- model when given, with their prices and the quantity on hand at @locCode; @withSpecs adds the
-- model's cross-selling text; @cn, when given, keeps the models whose Sales_Cn is @cn.

CREATE PROCEDURE spr_mst_GetPriceList
    @BrandCode varchar(20) = '',
    @CatCode varchar(20) = '',
    @withSpecs bit = 0,
    @locCode varchar(20) = '',
    @modelCode varchar(20) = '',
    @cn varchar(1) = ''
AS
    IF @withSpecs = 1
        SELECT S.stk_code, S.stk_desc, S.model_code, M.brand_code, S.sel_price, S.ws_price, S.agent_price, S.shelf_price, S.saving,
            isnull((SELECT sum(H.qty) FROM tbl_gen_stock_on_hand H WHERE H.stk_code = S.stk_code AND H.loc_code = @locCode), 0) AS qty,
            isnull(M.model_cross_sel, '') AS specs
        FROM tbl_mst_stock S INNER JOIN tbl_mst_model M ON M.model_code = S.model_code
        WHERE S.active = 'Y' AND (isnull(@CatCode, '') = '' OR S.cat_code = @CatCode)
          AND (isnull(@BrandCode, '') = '' OR M.brand_code = @BrandCode)
          AND (isnull(@modelCode, '') = '' OR S.model_code = @modelCode)
          AND (isnull(@cn, '') = '' OR M.Sales_Cn = @cn)
        ORDER BY S.model_code, S.stk_code
    ELSE
        SELECT S.stk_code, S.stk_desc, S.model_code, M.brand_code, S.sel_price, S.ws_price, S.agent_price, S.shelf_price, S.saving,
            isnull((SELECT sum(H.qty) FROM tbl_gen_stock_on_hand H WHERE H.stk_code = S.stk_code AND H.loc_code = @locCode), 0) AS qty
        FROM tbl_mst_stock S INNER JOIN tbl_mst_model M ON M.model_code = S.model_code
        WHERE S.active = 'Y' AND (isnull(@CatCode, '') = '' OR S.cat_code = @CatCode)
          AND (isnull(@BrandCode, '') = '' OR M.brand_code = @BrandCode)
          AND (isnull(@modelCode, '') = '' OR S.model_code = @modelCode)
          AND (isnull(@cn, '') = '' OR M.Sales_Cn = @cn)
        ORDER BY S.model_code, S.stk_code
GO

CREATE PROCEDURE spr_mst_GetPriceListapares
    @BrandCode varchar(20) = '',
    @CatCode varchar(20) = '',
    @withSpecs bit = 0,
    @locCode varchar(20) = '',
    @modelCode varchar(20) = ''
AS
    EXEC spr_mst_GetPriceList @BrandCode, @CatCode, @withSpecs, @locCode, @modelCode, ''
GO

-- ---------------------------------------------------------------------------------------------
-- Repair charges (clsStockMasterHandler)

-- The model's labour charge at @level_perc per cent, rounded to a whole amount; 0 for a model
-- with none
CREATE PROCEDURE spr_get_labour_charge_2
    @model_code varchar(20),
    @level_perc decimal(18,3),
    @labour int OUTPUT
AS
    SET @labour = 0
    SELECT @labour = convert(int, round(isnull(labour_charge, 0) * @level_perc / 100, 0))
    FROM tbl_ser_model_charge WHERE model_code = @model_code
GO

CREATE PROCEDURE spr_ser_software
    @model_code varchar(20),
    @software decimal(18,3) OUTPUT
AS
    SET @software = 0
    SELECT @software = isnull(software_charge, 0) FROM tbl_ser_model_charge WHERE model_code = @model_code
GO

-- ---------------------------------------------------------------------------------------------
-- Database e-mail notification (clsStockMasterHandler.SendMail): records the message

CREATE PROCEDURE sp_SQLNotify
    @From varchar(100),
    @To varchar(500),
    @Subject varchar(500),
    @Body varchar(max)
AS
    INSERT INTO tbl_sql_notify (mail_from, mail_to, subject, body, created_dt)
    VALUES (@From, @To, @Subject, @Body, getdate())
GO

-- ---------------------------------------------------------------------------------------------
-- Tools and equipment master and allocation (clsToolsMasterHandler). An item with serial numbers
-- (slno_avail 'Y') has one detail row per serial; otherwise allocation rows (line_no).
-- Calibration dates come as dd/mm/yyyy text.

CREATE PROCEDURE spr_Insert_tbl_mst_tool_equip
    @equip_no varchar(30),
    @equip_desc varchar(500),
    @slno_avail char(1),
    @stk_total int,
    @upd_by varchar(20),
    @equip_slno varchar(30),
    @equip_model_no varchar(30),
    @equip_brand varchar(20),
    @loc_code varchar(20),
    @last_calib_dt varchar(20),
    @calib_due_dt varchar(20),
    @certf char(1),
    @tool_user varchar(20),
    @remarks varchar(500),
    @active char(1),
    @line_no varchar(10),
    @stk_alloc char(1)
AS
    IF NOT EXISTS (SELECT * FROM tbl_mst_tool_equip_hdr WHERE equip_no = @equip_no)
        INSERT INTO tbl_mst_tool_equip_hdr (equip_no, equip_desc, slno_avail, stk_total, upd_by, upd_dt)
        VALUES (@equip_no, @equip_desc, @slno_avail, @stk_total, @upd_by, getdate())
    IF @slno_avail = 'Y'
        INSERT INTO tbl_mst_tool_equip_det (equip_no, equip_slno, equip_model_no, equip_brand, loc_code, last_calib_dt,
            calib_due_dt, certf, tool_user, remarks, upd_by, upd_dt, active)
        VALUES (@equip_no, @equip_slno, @equip_model_no, @equip_brand, @loc_code, convert(datetime, nullif(@last_calib_dt, ''), 103),
            convert(datetime, nullif(@calib_due_dt, ''), 103), @certf, @tool_user, @remarks, @upd_by, getdate(), @active)
    ELSE
        INSERT INTO tbl_mst_tool_equip_alloc (equip_no, equip_model_no, equip_brand, loc_code, last_calib_dt, calib_due_dt,
            certf, tool_user, stk_alloc, remarks, upd_by, upd_dt, active)
        VALUES (@equip_no, @equip_model_no, @equip_brand, @loc_code, convert(datetime, nullif(@last_calib_dt, ''), 103),
            convert(datetime, nullif(@calib_due_dt, ''), 103), @certf, @tool_user, @stk_alloc, @remarks, @upd_by, getdate(), @active)
GO

-- Changes the header and the serial's detail row or the allocation row @line_no; a new serial
-- or an empty @line_no adds a row
CREATE PROCEDURE spr_Update_tbl_mst_tool_equip
    @equip_no varchar(30),
    @equip_desc varchar(500),
    @slno_avail char(1),
    @stk_total int,
    @upd_by varchar(20),
    @equip_slno varchar(30),
    @equip_model_no varchar(30),
    @equip_brand varchar(20),
    @loc_code varchar(20),
    @last_calib_dt varchar(20),
    @calib_due_dt varchar(20),
    @certf char(1),
    @tool_user varchar(20),
    @remarks varchar(500),
    @active char(1),
    @line_no varchar(10),
    @stk_alloc char(1)
AS
    UPDATE tbl_mst_tool_equip_hdr
    SET equip_desc = @equip_desc, slno_avail = @slno_avail, stk_total = @stk_total, upd_by = @upd_by, upd_dt = getdate()
    WHERE equip_no = @equip_no
    IF @slno_avail = 'Y'
    BEGIN
        IF EXISTS (SELECT * FROM tbl_mst_tool_equip_det WHERE equip_no = @equip_no AND equip_slno = @equip_slno)
            UPDATE tbl_mst_tool_equip_det
            SET equip_model_no = @equip_model_no, equip_brand = @equip_brand, loc_code = @loc_code,
                last_calib_dt = convert(datetime, nullif(@last_calib_dt, ''), 103), calib_due_dt = convert(datetime, nullif(@calib_due_dt, ''), 103),
                certf = @certf, tool_user = @tool_user, remarks = @remarks, upd_by = @upd_by, upd_dt = getdate(), active = @active
            WHERE equip_no = @equip_no AND equip_slno = @equip_slno
        ELSE
            INSERT INTO tbl_mst_tool_equip_det (equip_no, equip_slno, equip_model_no, equip_brand, loc_code, last_calib_dt,
                calib_due_dt, certf, tool_user, remarks, upd_by, upd_dt, active)
            VALUES (@equip_no, @equip_slno, @equip_model_no, @equip_brand, @loc_code, convert(datetime, nullif(@last_calib_dt, ''), 103),
                convert(datetime, nullif(@calib_due_dt, ''), 103), @certf, @tool_user, @remarks, @upd_by, getdate(), @active)
    END
    ELSE IF isnull(@line_no, '') <> ''
        UPDATE tbl_mst_tool_equip_alloc
        SET equip_model_no = @equip_model_no, equip_brand = @equip_brand, loc_code = @loc_code,
            last_calib_dt = convert(datetime, nullif(@last_calib_dt, ''), 103), calib_due_dt = convert(datetime, nullif(@calib_due_dt, ''), 103),
            certf = @certf, tool_user = @tool_user, stk_alloc = @stk_alloc, remarks = @remarks, upd_by = @upd_by,
            upd_dt = getdate(), active = @active
        WHERE line_no = convert(int, @line_no) AND equip_no = @equip_no
    ELSE
        INSERT INTO tbl_mst_tool_equip_alloc (equip_no, equip_model_no, equip_brand, loc_code, last_calib_dt, calib_due_dt,
            certf, tool_user, stk_alloc, remarks, upd_by, upd_dt, active)
        VALUES (@equip_no, @equip_model_no, @equip_brand, @loc_code, convert(datetime, nullif(@last_calib_dt, ''), 103),
            convert(datetime, nullif(@calib_due_dt, ''), 103), @certf, @tool_user, @stk_alloc, @remarks, @upd_by, getdate(), @active)
GO

-- ---------------------------------------------------------------------------------------------
-- CCT (circuit) references (clsCctRefHandler): an upload first backs up and clears the current
-- references; a failed upload restores them.

CREATE PROCEDURE spr_Insert_tbl_ser_cct_ref
    @model_code varchar(20),
    @cct_ref varchar(30),
    @stk_code varchar(35),
    @repair_module varchar(30),
    @ser_code varchar(20),
    @ser_level varchar(20),
    @cct_desc varchar(500),
    @created_by varchar(20)
AS
    INSERT INTO tbl_ser_cct_ref (model_code, cct_ref, stk_code, repair_module, ser_code, ser_level, cct_desc, created_dt)
    VALUES (@model_code, @cct_ref, @stk_code, @repair_module, @ser_code, @ser_level, @cct_desc, getdate())
GO

CREATE PROCEDURE spr_BackUp_tbl_ser_cct_ref
AS
    DELETE FROM tbl_ser_cct_ref_backup
    INSERT INTO tbl_ser_cct_ref_backup (model_code, stk_code, cct_ref, cct_desc, repair_module, ser_code, ser_level, created_dt)
    SELECT model_code, stk_code, cct_ref, cct_desc, repair_module, ser_code, ser_level, created_dt FROM tbl_ser_cct_ref
    DELETE FROM tbl_ser_cct_ref
GO

CREATE PROCEDURE spr_Restore_tbl_ser_cct_ref
AS
    DELETE FROM tbl_ser_cct_ref
    INSERT INTO tbl_ser_cct_ref (model_code, stk_code, cct_ref, cct_desc, repair_module, ser_code, ser_level, created_dt)
    SELECT model_code, stk_code, cct_ref, cct_desc, repair_module, ser_code, ser_level, created_dt FROM tbl_ser_cct_ref_backup
GO

-- ---------------------------------------------------------------------------------------------
-- FCC stock-master import (clsstockImportHandler) and the upload status (clsUpload_Handler)

-- Adds the unread imported items that are not stock items yet. @read_count_stk is the count the
-- page showed (clsstockImportHandler.listData); when the import table no longer holds that many,
-- nothing is added and @message is 'MISMATCH', else 'SUCCESS'.
CREATE PROCEDURE spr_fcc_stock_import
    @user_code varchar(20),
    @read_count_stk int,
    @message varchar(10) OUTPUT
AS
    DECLARE @found int
    SELECT @found = count(stk_code) FROM tbl_fcc_stock_import
    WHERE data_read = 'N' AND stk_code NOT IN (SELECT stk_code FROM tbl_mst_stock)
    IF @found <> @read_count_stk
    BEGIN
        SET @message = 'MISMATCH'
        RETURN
    END
    BEGIN TRANSACTION
    INSERT INTO tbl_mst_stock (stk_code, stk_desc, cat_code, model_code, sel_price, active, upd_by, upd_dt, lty_per, created_by, created_dt)
    SELECT stk_code, isnull(stk_desc, ''), cat_code, model_code, sel_price, 'Y', @user_code, getdate(), 0, @user_code, getdate()
    FROM tbl_fcc_stock_import
    WHERE data_read = 'N' AND stk_code NOT IN (SELECT stk_code FROM tbl_mst_stock)
    UPDATE tbl_fcc_stock_import SET data_read = 'Y' WHERE data_read = 'N'
    IF EXISTS (SELECT * FROM tbl_fcc_upload WHERE trn_type = 'STK')
        UPDATE tbl_fcc_upload SET last_imp_dt = getdate(), imp_user_code = @user_code, read_count_stk = @read_count_stk
        WHERE trn_type = 'STK'
    ELSE
        INSERT INTO tbl_fcc_upload (trn_type, last_imp_dt, imp_user_code, read_count_stk)
        VALUES ('STK', getdate(), @user_code, @read_count_stk)
    COMMIT TRANSACTION
    SET @message = 'SUCCESS'
GO

-- Records an import of @trn_type: the caller sends the user code as @loc_code and the count of
-- stock codes read as @stk_code
CREATE PROCEDURE spr_Update_tbl_fcc_upload_stk
    @trn_type varchar(20),
    @loc_code varchar(20),
    @stk_code int
AS
    IF EXISTS (SELECT * FROM tbl_fcc_upload WHERE trn_type = @trn_type)
        UPDATE tbl_fcc_upload SET last_imp_dt = getdate(), imp_user_code = @loc_code, read_count_stk = @stk_code
        WHERE trn_type = @trn_type
    ELSE
        INSERT INTO tbl_fcc_upload (trn_type, last_imp_dt, imp_user_code, read_count_stk)
        VALUES (@trn_type, getdate(), @loc_code, @stk_code)
GO

-- Records an export of the transactions waiting in the FCC export tables (trn_type 'EXPORT':
-- when, and how many headers, lines and transfers); @errMsg '0'
CREATE PROCEDURE spr_Export_Transaction
    @errMsg varchar(5) OUTPUT
AS
    DECLARE @hdr int, @det int, @trans int
    SELECT @hdr = count(*) FROM tbl_fcc_export_trn_hdr
    SELECT @det = count(*) FROM tbl_fcc_export_trn_det
    SELECT @trans = count(*) FROM tbl_fcc_export_transfer
    IF EXISTS (SELECT * FROM tbl_fcc_upload WHERE trn_type = 'EXPORT')
        UPDATE tbl_fcc_upload SET last_upd_dt = getdate(), read_count_hdr = @hdr, read_count_det = @det, read_count_trans = @trans
        WHERE trn_type = 'EXPORT'
    ELSE
        INSERT INTO tbl_fcc_upload (trn_type, last_upd_dt, read_count_hdr, read_count_det, read_count_trans)
        VALUES ('EXPORT', getdate(), @hdr, @det, @trans)
    SET @errMsg = '0'
GO

-- ---------------------------------------------------------------------------------------------
-- Promotion master (clsPromotionMasterHandler)

CREATE PROCEDURE spr_Insert_tbl_mst_promotion
    @prmt_desc varchar(500),
    @valid_from_dt datetime,
    @valid_to_dt datetime,
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1),
    @created_by varchar(20)
AS
    INSERT INTO tbl_mst_promotion (prmt_desc, valid_from_dt, valid_to_dt, upd_by, upd_dt, active, created_by, created_dt)
    VALUES (@prmt_desc, @valid_from_dt, @valid_to_dt, @upd_by, @upd_dt, @active, @created_by, getdate())
GO

CREATE PROCEDURE spr_Update_tbl_mst_promotion
    @prmt_desc varchar(500),
    @valid_from_dt datetime,
    @valid_to_dt datetime,
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1),
    @prmt_code int
AS
    UPDATE tbl_mst_promotion
    SET prmt_desc = @prmt_desc, valid_from_dt = @valid_from_dt, valid_to_dt = @valid_to_dt, upd_by = @upd_by, upd_dt = @upd_dt,
        active = @active
    WHERE prmt_code = @prmt_code
GO

CREATE PROCEDURE spr_Delete_tbl_mst_promotion
    @prmt_code int
AS
    DELETE FROM tbl_mst_promotion WHERE prmt_code = @prmt_code
GO

-- ---------------------------------------------------------------------------------------------
-- Loyalty percentage per category (clsLoyaltyMasterDefHandler)

CREATE PROCEDURE spr_Insert_tbl_mst_loyalty_def
    @cat_code varchar(20),
    @lty_per decimal(18,3),
    @created_by varchar(20),
    @created_dt datetime,
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1)
AS
    INSERT INTO tbl_mst_loyalty_def (cat_code, lty_per, created_by, created_dt, upd_by, upd_dt, active)
    VALUES (@cat_code, @lty_per, @created_by, @created_dt, @upd_by, @upd_dt, @active)
GO

CREATE PROCEDURE spr_Update_tbl_mst_loyalty_def
    @cat_code varchar(20),
    @lty_per decimal(18,3),
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1)
AS
    UPDATE tbl_mst_loyalty_def SET lty_per = @lty_per, upd_by = @upd_by, upd_dt = @upd_dt, active = @active
    WHERE cat_code = @cat_code
GO

CREATE PROCEDURE spr_Delete_tbl_mst_loyalty_def
    @cat_code varchar(20)
AS
    DELETE FROM tbl_mst_loyalty_def WHERE cat_code = @cat_code
GO
