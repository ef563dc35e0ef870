-- Service orders, from booking to return (clsSerOrderHandler, clsSerOrdEstimateHdrHandler,
-- clsSerOrdEstimateDetHandler, clsCSOHandler, clsSerCCHdrHandler, clsSwapTransationHandler).

-- The product code an order is allocated under (spr_Allocate_Technician_Logistic; clsSerNokiaRepHandler prod_code)
ALTER TABLE dbo.tbl_ser_order_alloc ADD product_code varchar(30) NULL
GO

-- Gives the next free order number of a location: its code followed by a running number, 10
-- characters in all (GetNextServiceOrderNumber and the booking procedures).
CREATE PROCEDURE spr_Generate_Service_Order_Number
    @strloccode varchar(20),
    @generated_no varchar(10) OUTPUT
AS
    DECLARE @n int
    SELECT @n = COUNT(*) + 1 FROM tbl_ser_order WHERE left(ord_no, len(@strloccode)) = @strloccode
    SET @generated_no = @strloccode + right('0000000000' + convert(varchar(10), @n), 10 - len(@strloccode))
    WHILE EXISTS (SELECT ord_no FROM tbl_ser_order WHERE ord_no = @generated_no)
    BEGIN
        SET @n = @n + 1
        SET @generated_no = @strloccode + right('0000000000' + convert(varchar(10), @n), 10 - len(@strloccode))
    END
GO

-- Writes back the fields of an order record (UpdateData)
CREATE PROCEDURE spr_Update_tbl_ser_order
    @ord_no varchar(10), @trn_dt datetime, @custm_code int, @billing_type char(1), @stk_code varchar(35),
    @stk_desc varchar(500), @mobile_slno varchar(30), @model_code varchar(20), @ser_sts varchar(10),
    @estimate decimal(18,3), @loaner_slno varchar(30), @rpt_problem varchar(500),
    @sympt_code1 varchar(20), @sympt_desc1 varchar(500), @sympt_code2 varchar(20), @sympt_desc2 varchar(500),
    @sympt_code3 varchar(20), @sympt_desc3 varchar(500), @sympt_code4 varchar(20), @sympt_desc4 varchar(500),
    @loc_code_deliv varchar(20), @wksp_code varchar(20), @fwd_drv_alloc_dt datetime, @fwd_drv varchar(20),
    @ret_drv varchar(20), @atchmt char(1), @logistic_rmk varchar(500), @logistic_in_dt datetime,
    @logistic_out_dt datetime, @remarks varchar(500), @qlty_approved_status char(1), @swap_status char(1),
    @cross_sel_req char(1), @wksp_rmk varchar(500), @tech_code varchar(20), @ime_tech_code varchar(20),
    @ord_no_prev varchar(10), @ord_no_new varchar(10), @status int, @backupreq char(1), @loc_code varchar(20),
    @user_code varchar(20)
AS
    UPDATE tbl_ser_order
    SET trn_dt = @trn_dt, custm_code = @custm_code, billing_type = @billing_type, stk_code = @stk_code,
        stk_desc = @stk_desc, mobile_slno = @mobile_slno, model_code = @model_code, ser_sts = @ser_sts,
        estimate = @estimate, loaner_slno = @loaner_slno, rpt_problem = @rpt_problem,
        sympt_code1 = @sympt_code1, sympt_desc1 = @sympt_desc1, sympt_code2 = @sympt_code2, sympt_desc2 = @sympt_desc2,
        sympt_code3 = @sympt_code3, sympt_desc3 = @sympt_desc3, sympt_code4 = @sympt_code4, sympt_desc4 = @sympt_desc4,
        loc_code_deliv = @loc_code_deliv, wksp_code = @wksp_code, fwd_drv_alloc_dt = @fwd_drv_alloc_dt,
        fwd_drv = @fwd_drv, ret_drv = @ret_drv, atchmt = @atchmt, logistic_rmk = @logistic_rmk,
        logistic_in_dt = @logistic_in_dt, logistic_out_dt = @logistic_out_dt, remarks = @remarks,
        qlty_approved_status = @qlty_approved_status, swap_status = @swap_status, cross_sel_req = @cross_sel_req,
        wksp_rmk = @wksp_rmk, tech_code = @tech_code, ime_tech_code = @ime_tech_code, ord_no_prev = @ord_no_prev,
        ord_no_new = @ord_no_new, status = @status, backup_req = @backupreq, loc_code = @loc_code,
        user_code = @user_code, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no
GO

-- Sets the promised delivery date of an order (update_deliv_date)
CREATE PROCEDURE spr_update_deliv_date
    @ord_no varchar(10),
    @deliv_date datetime
AS
    UPDATE tbl_ser_order SET deliv_date = @deliv_date WHERE ord_no = @ord_no
GO

-- Sends an open order to another workshop (ChangeWorkshop). @errMsg is '' when done, otherwise
-- why not: the order is unknown, or closed (status 15 or 18).
CREATE PROCEDURE spr_Change_Workshop
    @closeOrderNo varchar(10),
    @wksp_code varchar(20),
    @user_code varchar(20),
    @loc_code varchar(20),
    @errMsg varchar(10) OUTPUT
AS
    SET @errMsg = ''
    IF NOT EXISTS (SELECT ord_no FROM tbl_ser_order WHERE ord_no = @closeOrderNo)
        SET @errMsg = 'NOT FOUND'
    ELSE IF EXISTS (SELECT ord_no FROM tbl_ser_order WHERE ord_no = @closeOrderNo AND status IN (15, 18))
        SET @errMsg = 'CLOSED'
    ELSE
        UPDATE tbl_ser_order SET wksp_code = @wksp_code, upd_by = @user_code, upd_dt = getdate()
        WHERE ord_no = @closeOrderNo
GO

-- Checks the comma lists of estimate lines a technician enters (ValidateSODetails): each symptom
-- (group 'symp'), fault (group 'faul') and part code (tbl_mst_stock) must exist, and each quantity
-- of a part must be on hand at @loc_code. Each result list holds 'Y' or 'N' per item, the
-- description lists the descriptions (and the price list the part prices) in the same order;
-- @blnError is 'True' when any item fails.
CREATE PROCEDURE spr_Validate_Tech_SO_data
    @strSymptomCode varchar(4000), @strFaultcode varchar(4000), @strPartcode varchar(4000), @strQty varchar(4000),
    @loc_code varchar(20),
    @strSymptomCodeResult varchar(4000) OUTPUT, @strsymptomCodeDesc varchar(8000) OUTPUT,
    @strFaultcodeResult varchar(4000) OUTPUT, @strFaultcodeDesc varchar(8000) OUTPUT,
    @strPartcodeResult varchar(4000) OUTPUT, @strPartcodeDesc varchar(8000) OUTPUT,
    @strPartcodePrice varchar(8000) OUTPUT, @strQtyResult varchar(4000) OUTPUT, @blnError varchar(10) OUTPUT
AS
    DECLARE @symp varchar(20), @faul varchar(20), @part varchar(35), @qty varchar(20), @desc varchar(500),
        @price decimal(18,3), @onhand int, @sep varchar(1)
    SELECT @strSymptomCodeResult = '', @strsymptomCodeDesc = '', @strFaultcodeResult = '', @strFaultcodeDesc = '',
        @strPartcodeResult = '', @strPartcodeDesc = '', @strPartcodePrice = '', @strQtyResult = '',
        @blnError = 'False', @sep = ''
    SELECT @strSymptomCode = @strSymptomCode + ',', @strFaultcode = @strFaultcode + ',',
        @strPartcode = @strPartcode + ',', @strQty = @strQty + ','
    WHILE len(@strSymptomCode) > 1
    BEGIN
        SET @symp = ltrim(rtrim(left(@strSymptomCode, charindex(',', @strSymptomCode) - 1)))
        SET @strSymptomCode = substring(@strSymptomCode, charindex(',', @strSymptomCode) + 1, 4000)
        SET @faul = ltrim(rtrim(left(@strFaultcode, charindex(',', @strFaultcode) - 1)))
        SET @strFaultcode = substring(@strFaultcode, charindex(',', @strFaultcode) + 1, 4000)
        SET @part = ltrim(rtrim(left(@strPartcode, charindex(',', @strPartcode) - 1)))
        SET @strPartcode = substring(@strPartcode, charindex(',', @strPartcode) + 1, 4000)
        SET @qty = ltrim(rtrim(left(@strQty, charindex(',', @strQty) - 1)))
        SET @strQty = substring(@strQty, charindex(',', @strQty) + 1, 4000)

        SET @desc = NULL
        SELECT @desc = gp_desc FROM tbl_mst_group WHERE gp_code_def = 'symp' AND gp_code = @symp
        SET @strSymptomCodeResult = @strSymptomCodeResult + @sep + CASE WHEN @desc IS NULL THEN 'N' ELSE 'Y' END
        SET @strsymptomCodeDesc = @strsymptomCodeDesc + @sep + ISNULL(@desc, '')
        IF @desc IS NULL SET @blnError = 'True'

        SET @desc = NULL
        SELECT @desc = gp_desc FROM tbl_mst_group WHERE gp_code_def = 'faul' AND gp_code = @faul
        SET @strFaultcodeResult = @strFaultcodeResult + @sep + CASE WHEN @desc IS NULL THEN 'N' ELSE 'Y' END
        SET @strFaultcodeDesc = @strFaultcodeDesc + @sep + ISNULL(@desc, '')
        IF @desc IS NULL SET @blnError = 'True'

        SELECT @desc = NULL, @price = NULL
        SELECT @desc = stk_desc, @price = sel_price FROM tbl_mst_stock WHERE stk_code = @part
        SET @strPartcodeResult = @strPartcodeResult + @sep + CASE WHEN @desc IS NULL THEN 'N' ELSE 'Y' END
        SET @strPartcodeDesc = @strPartcodeDesc + @sep + ISNULL(@desc, '')
        SET @strPartcodePrice = @strPartcodePrice + @sep + ISNULL(convert(varchar(20), @price), '')
        IF @desc IS NULL SET @blnError = 'True'

        SELECT @onhand = ISNULL(SUM(qty), 0) FROM tbl_gen_stock_on_hand WHERE loc_code = @loc_code AND stk_code = @part
        IF isnumeric(@qty) = 1 AND convert(int, @qty) <= @onhand
            SET @strQtyResult = @strQtyResult + @sep + 'Y'
        ELSE
        BEGIN
            SET @strQtyResult = @strQtyResult + @sep + 'N'
            SET @blnError = 'True'
        END
        SET @sep = ','
    END
GO

-- The same checks for a level-2 workshop (ValidateSODetails2)
CREATE PROCEDURE spr_Validate_Tech_SO_data_2
    @strSymptomCode varchar(4000), @strFaultcode varchar(4000), @strPartcode varchar(4000), @strQty varchar(4000),
    @loc_code varchar(20),
    @strSymptomCodeResult varchar(4000) OUTPUT, @strsymptomCodeDesc varchar(8000) OUTPUT,
    @strFaultcodeResult varchar(4000) OUTPUT, @strFaultcodeDesc varchar(8000) OUTPUT,
    @strPartcodeResult varchar(4000) OUTPUT, @strPartcodeDesc varchar(8000) OUTPUT,
    @strPartcodePrice varchar(8000) OUTPUT, @strQtyResult varchar(4000) OUTPUT, @blnError varchar(10) OUTPUT
AS
    EXEC spr_Validate_Tech_SO_data @strSymptomCode, @strFaultcode, @strPartcode, @strQty, @loc_code,
        @strSymptomCodeResult OUTPUT, @strsymptomCodeDesc OUTPUT, @strFaultcodeResult OUTPUT, @strFaultcodeDesc OUTPUT,
        @strPartcodeResult OUTPUT, @strPartcodeDesc OUTPUT, @strPartcodePrice OUTPUT, @strQtyResult OUTPUT,
        @blnError OUTPUT
GO

-- The CCT references and repair modules of a part in a model, as comma lists (GetCCTRepairModules)
CREATE PROCEDURE spr_Get_CCT_RepairModule
    @sPartcode varchar(35),
    @sModelcode varchar(20),
    @sCCT varchar(1000) OUTPUT,
    @sRepairModule varchar(1000) OUTPUT
AS
    DECLARE @last varchar(30), @cct varchar(30), @module varchar(30)
    SELECT @sCCT = '', @sRepairModule = '', @last = ''
    WHILE EXISTS (SELECT cct_ref FROM tbl_ser_cct_ref WHERE stk_code = @sPartcode AND model_code = @sModelcode AND cct_ref > @last)
    BEGIN
        SELECT TOP 1 @cct = cct_ref, @module = ISNULL(repair_module, '') FROM tbl_ser_cct_ref
        WHERE stk_code = @sPartcode AND model_code = @sModelcode AND cct_ref > @last ORDER BY cct_ref
        SELECT @sCCT = @sCCT + CASE WHEN @last = '' THEN '' ELSE ',' END + @cct,
               @sRepairModule = @sRepairModule + CASE WHEN @last = '' THEN '' ELSE ',' END + @module,
               @last = @cct
    END
GO

-- Whether a CCT reference and a repair module belong to a part in a model: 'Y' or 'N' each
-- (ValidateCCTRepairModules)
CREATE PROCEDURE spr_Validate_CCT_RepairModule
    @sPartcode varchar(35),
    @sModelcode varchar(20),
    @sCCT varchar(30),
    @sRepairModule varchar(30),
    @sCCTResult varchar(1000) OUTPUT,
    @sRepairModuleResult varchar(1000) OUTPUT
AS
    SELECT @sCCTResult = 'N', @sRepairModuleResult = 'N'
    IF EXISTS (SELECT cct_ref FROM tbl_ser_cct_ref WHERE stk_code = @sPartcode AND model_code = @sModelcode AND cct_ref = @sCCT)
        SET @sCCTResult = 'Y'
    IF EXISTS (SELECT cct_ref FROM tbl_ser_cct_ref WHERE stk_code = @sPartcode AND model_code = @sModelcode AND repair_module = @sRepairModule)
        SET @sRepairModuleResult = 'Y'
GO

-- Takes a part off an order's live estimate lines, keeping the quantity already received (ClearPartCode)
CREATE PROCEDURE spr_ClearPartCode_Level2
    @ord_no varchar(30),
    @part_code varchar(35),
    @qty_received int,
    @loc_code varchar(20),
    @user_code varchar(20)
AS
    UPDATE tbl_ser_ord_estimate_det
    SET part_code = '', qty_received = @qty_received, loc_code = @loc_code, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND part_code = @part_code AND active = 'Y'
GO

-- Takes a line off an estimate; the line stays, marked inactive (DeleteSOEstimateData)
CREATE PROCEDURE spr_Delete_SO_Estimate
    @ord_no varchar(30),
    @line_no int,
    @upd_by varchar(20)
AS
    UPDATE tbl_ser_ord_estimate_det SET active = 'N', upd_by = @upd_by, upd_dt = getdate()
    WHERE ord_no = @ord_no AND line_no = @line_no AND active = 'Y'
GO

-- Books a service order at a showroom (InsertData): the order (numbered at @shwLocCode when @ord_no is empty),
-- the phone's warranty row (added or brought up to date) and the order's first status row.
CREATE PROCEDURE spr_Insert_tbl_ser_order
    @ord_no varchar(10), @custm_code int, @billing_type char(1), @stk_code varchar(35), @stk_desc varchar(500),
    @mobile_slno varchar(30), @model_code varchar(20), @ser_sts varchar(10), @estimate decimal(18,3),
    @loaner_slno varchar(30), @rpt_problem varchar(500),
    @sympt_code1 varchar(20), @sympt_desc1 varchar(500), @sympt_code2 varchar(20), @sympt_desc2 varchar(500),
    @sympt_code3 varchar(20), @sympt_desc3 varchar(500), @sympt_code4 varchar(20), @sympt_desc4 varchar(500),
    @loc_code_deliv varchar(20), @wksp_code varchar(20), @fwd_drv varchar(20), @ret_drv varchar(20), @atchmt char(1),
    @logistic_rmk varchar(500), @remarks varchar(500), @qlty_approved_status char(1), @swap_status char(1),
    @cross_sel_req char(1), @wksp_rmk varchar(500), @tech_code varchar(20), @ime_tech_code varchar(20),
    @ord_no_prev varchar(10), @ord_no_new varchar(10), @status int, @loc_code varchar(20), @user_code varchar(20),
    @mobile_type varchar(2), @fcc_set varchar(10), @void_wty char(1), @wty_start_dt datetime, @wty_end_dt datetime,
    @last_sal_inv_no varchar(30), @last_ser_inv_no varchar(30), @last_ser_ord_no varchar(30), @upd_by varchar(20),
    @upd_dt datetime, @department varchar(50), @event_seq_no int, @login_dt datetime, @logout_dt datetime,
    @shwLocCode varchar(20), @created_by varchar(20), @backupreq char(1), @strordno varchar(10) OUTPUT,
    @bt_no varchar(20), @deliv_date datetime, @wty_nol_start_dt datetime, @wty_nol_end_dt datetime, @pop datetime
AS
    IF ISNULL(@ord_no, '') = ''
        EXEC spr_Generate_Service_Order_Number @shwLocCode, @ord_no OUTPUT
    INSERT INTO tbl_ser_order (ord_no, trn_dt, custm_code, billing_type, stk_code, stk_desc, mobile_slno, model_code,
        ser_sts, estimate, loaner_slno, rpt_problem, sympt_code1, sympt_desc1, sympt_code2, sympt_desc2, sympt_code3,
        sympt_desc3, sympt_code4, sympt_desc4, loc_code_deliv, wksp_code, fwd_drv, ret_drv, atchmt, logistic_rmk,
        remarks, qlty_approved_status, swap_status, cross_sel_req, wksp_rmk, tech_code, ime_tech_code, ord_no_prev,
        ord_no_new, status, loc_code, user_code, backup_req, bt_no, deliv_date, mobile_type, created_by, upd_by)
    VALUES (@ord_no, getdate(), @custm_code, @billing_type, @stk_code, @stk_desc, @mobile_slno, @model_code,
        @ser_sts, @estimate, @loaner_slno, @rpt_problem, @sympt_code1, @sympt_desc1, @sympt_code2, @sympt_desc2, @sympt_code3,
        @sympt_desc3, @sympt_code4, @sympt_desc4, @loc_code_deliv, @wksp_code, @fwd_drv, @ret_drv, @atchmt, @logistic_rmk,
        @remarks, @qlty_approved_status, @swap_status, @cross_sel_req, @wksp_rmk, @tech_code, @ime_tech_code, @ord_no_prev,
        @ord_no_new, @status, @loc_code, @user_code, @backupreq, @bt_no, @deliv_date, @mobile_type, @created_by, @created_by)
    IF EXISTS (SELECT mobile_slno FROM tbl_gen_warranty WHERE mobile_slno = @mobile_slno)
        UPDATE tbl_gen_warranty
        SET fcc_set = @fcc_set, void_wty = @void_wty, wty_start_dt = @wty_start_dt, wty_end_dt = @wty_end_dt,
            last_sal_inv_no = @last_sal_inv_no, last_ser_inv_no = @last_ser_inv_no, last_ser_ord_no = @ord_no,
            wty_nol_start_dt = @wty_nol_start_dt, wty_nol_end_dt = @wty_nol_end_dt, pop = @pop,
            upd_by = @upd_by, upd_dt = @upd_dt
        WHERE mobile_slno = @mobile_slno
    ELSE
        INSERT INTO tbl_gen_warranty (mobile_slno, stk_code, model_code, loc_code, mobile_type, fcc_set, void_wty,
            wty_start_dt, wty_end_dt, last_sal_inv_no, last_ser_inv_no, last_ser_ord_no, wty_nol_start_dt,
            wty_nol_end_dt, pop, upd_by, upd_dt)
        VALUES (@mobile_slno, @stk_code, @model_code, @loc_code, @mobile_type, @fcc_set, @void_wty,
            @wty_start_dt, @wty_end_dt, @last_sal_inv_no, @last_ser_inv_no, @ord_no, @wty_nol_start_dt,
            @wty_nol_end_dt, @pop, @upd_by, @upd_dt)
    INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, logout_dt, user_code, department, loc_code)
    VALUES (@ord_no, @event_seq_no, @status, @login_dt, @logout_dt, @user_code, @department, @loc_code)
    SET @strordno = @ord_no
GO

-- Books a service order at a reception (RecInsertData): the order (numbered at @shwLocCode when @ord_no is empty),
-- the phone's warranty row (added or brought up to date) and the order's first status row.
CREATE PROCEDURE spr_rec_Insert_tbl_ser_order
    @ord_no varchar(10), @custm_code int, @billing_type char(1), @stk_code varchar(35), @stk_desc varchar(500),
    @mobile_slno varchar(30), @model_code varchar(20), @ser_sts varchar(10), @estimate decimal(18,3),
    @loaner_slno varchar(30), @rpt_problem varchar(500),
    @sympt_code1 varchar(20), @sympt_desc1 varchar(500), @sympt_code2 varchar(20), @sympt_desc2 varchar(500),
    @sympt_code3 varchar(20), @sympt_desc3 varchar(500), @sympt_code4 varchar(20), @sympt_desc4 varchar(500),
    @loc_code_deliv varchar(20), @wksp_code varchar(20), @fwd_drv varchar(20), @ret_drv varchar(20), @atchmt char(1),
    @logistic_rmk varchar(500), @remarks varchar(500), @qlty_approved_status char(1), @swap_status char(1),
    @cross_sel_req char(1), @wksp_rmk varchar(500), @tech_code varchar(20), @ime_tech_code varchar(20),
    @ord_no_prev varchar(10), @ord_no_new varchar(10), @status int, @loc_code varchar(20), @user_code varchar(20),
    @mobile_type varchar(2), @fcc_set varchar(10), @void_wty char(1), @wty_start_dt datetime, @wty_end_dt datetime,
    @last_sal_inv_no varchar(30), @last_ser_inv_no varchar(30), @last_ser_ord_no varchar(30), @upd_by varchar(20),
    @upd_dt datetime, @department varchar(50), @event_seq_no int, @login_dt datetime, @logout_dt datetime,
    @shwLocCode varchar(20), @created_by varchar(20), @backupreq char(1), @strordno varchar(10) OUTPUT,
    @bt_no varchar(20), @deliv_date datetime, @wty_nol_start_dt datetime, @wty_nol_end_dt datetime, @pop datetime
AS
    EXEC spr_Insert_tbl_ser_order @ord_no, @custm_code, @billing_type, @stk_code, @stk_desc, @mobile_slno, @model_code,
        @ser_sts, @estimate, @loaner_slno, @rpt_problem, @sympt_code1, @sympt_desc1, @sympt_code2, @sympt_desc2,
        @sympt_code3, @sympt_desc3, @sympt_code4, @sympt_desc4, @loc_code_deliv, @wksp_code, @fwd_drv, @ret_drv,
        @atchmt, @logistic_rmk, @remarks, @qlty_approved_status, @swap_status, @cross_sel_req, @wksp_rmk, @tech_code,
        @ime_tech_code, @ord_no_prev, @ord_no_new, @status, @loc_code, @user_code, @mobile_type, @fcc_set, @void_wty,
        @wty_start_dt, @wty_end_dt, @last_sal_inv_no, @last_ser_inv_no, @last_ser_ord_no, @upd_by, @upd_dt,
        @department, @event_seq_no, @login_dt, @logout_dt, @shwLocCode, @created_by, @backupreq, @strordno OUTPUT,
        @bt_no, @deliv_date, @wty_nol_start_dt, @wty_nol_end_dt, @pop
GO

-- Books a service order for the Ayar workshop (InsertDataAyar): the order (numbered at @shwLocCode when @ord_no is empty),
-- the phone's warranty row (added or brought up to date) and the order's first status row.
CREATE PROCEDURE spr_Insert_tbl_ser_order_ayar
    @ord_no varchar(10), @custm_code int, @billing_type char(1), @stk_code varchar(35), @stk_desc varchar(500),
    @mobile_slno varchar(30), @model_code varchar(20), @ser_sts varchar(10), @estimate decimal(18,3),
    @loaner_slno varchar(30), @rpt_problem varchar(500),
    @sympt_code1 varchar(20), @sympt_desc1 varchar(500), @sympt_code2 varchar(20), @sympt_desc2 varchar(500),
    @sympt_code3 varchar(20), @sympt_desc3 varchar(500), @sympt_code4 varchar(20), @sympt_desc4 varchar(500),
    @loc_code_deliv varchar(20), @wksp_code varchar(20), @fwd_drv varchar(20), @ret_drv varchar(20), @atchmt char(1),
    @logistic_rmk varchar(500), @remarks varchar(500), @qlty_approved_status char(1), @swap_status char(1),
    @cross_sel_req char(1), @wksp_rmk varchar(500), @tech_code varchar(20), @ime_tech_code varchar(20),
    @ord_no_prev varchar(10), @ord_no_new varchar(10), @status int, @loc_code varchar(20), @user_code varchar(20),
    @mobile_type varchar(2), @fcc_set varchar(10), @void_wty char(1), @wty_start_dt datetime, @wty_end_dt datetime,
    @last_sal_inv_no varchar(30), @last_ser_inv_no varchar(30), @last_ser_ord_no varchar(30), @upd_by varchar(20),
    @upd_dt datetime, @department varchar(50), @event_seq_no int, @login_dt datetime, @logout_dt datetime,
    @shwLocCode varchar(20), @created_by varchar(20), @backupreq char(1), @strordno varchar(10) OUTPUT,
    @bt_no varchar(20), @deliv_date datetime, @wty_nol_start_dt datetime, @wty_nol_end_dt datetime, @pop datetime
AS
    EXEC spr_Insert_tbl_ser_order @ord_no, @custm_code, @billing_type, @stk_code, @stk_desc, @mobile_slno, @model_code,
        @ser_sts, @estimate, @loaner_slno, @rpt_problem, @sympt_code1, @sympt_desc1, @sympt_code2, @sympt_desc2,
        @sympt_code3, @sympt_desc3, @sympt_code4, @sympt_desc4, @loc_code_deliv, @wksp_code, @fwd_drv, @ret_drv,
        @atchmt, @logistic_rmk, @remarks, @qlty_approved_status, @swap_status, @cross_sel_req, @wksp_rmk, @tech_code,
        @ime_tech_code, @ord_no_prev, @ord_no_new, @status, @loc_code, @user_code, @mobile_type, @fcc_set, @void_wty,
        @wty_start_dt, @wty_end_dt, @last_sal_inv_no, @last_ser_inv_no, @last_ser_ord_no, @upd_by, @upd_dt,
        @department, @event_seq_no, @login_dt, @logout_dt, @shwLocCode, @created_by, @backupreq, @strordno OUTPUT,
        @bt_no, @deliv_date, @wty_nol_start_dt, @wty_nol_end_dt, @pop
GO

-- Saves a repair estimate, workshop, level 1 (InsertSOEstimateData): only while the order stands at @Status (else nothing is
-- written and no row counts); writes the header, adds the line, the warranty's void flag
-- for @mobile_slno, and moves the order to @Status_New with a new status row when it differs.
CREATE PROCEDURE spr_Insert_SO_Estimate
    @ord_no varchar(30), @sw_ver_old varchar(100), @sw_ver_new varchar(100), @ser_code varchar(20), @ser_level varchar(10),
    @maintenance_disc decimal(18,3), @wksp_charge decimal(18,3), @labour_charge decimal(18,3),
    @total_spares_charge decimal(18,3), @custm_approved char(1), @qlty_failed_count int, @ime_status varchar(10),
    @tech_rmk varchar(500), @tech_ime_rmk varchar(500), @supervisor_rmk varchar(500), @callcenter_rmk varchar(500),
    @qlty_rmk varchar(500), @sticker_Y_N char(1), @loc_code varchar(20), @user_code varchar(20),
    @line_no int, @sympt_code varchar(20), @fault_code varchar(20), @part_code varchar(35), @key_repair varchar(10),
    @qty_estimate int, @qty_received int, @spares_charge decimal(18,3), @CCT varchar(30), @repair_module varchar(30),
    @chargeable char(1), @show_in_bill char(1), @billing_type char(1), @model_code varchar(20),
    @Status int, @Status_New int, @Department varchar(50), @IMETCode varchar(20),
    @WorkshopRem varchar(500), @void_wty char(1) = '', @mobile_slno varchar(30) = ''
AS
    UPDATE tbl_ser_order SET wksp_rmk = @WorkshopRem, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    IF @IMETCode <> ''
        UPDATE tbl_ser_order SET ime_tech_code = @IMETCode WHERE ord_no = @ord_no
    IF EXISTS (SELECT ord_no FROM tbl_ser_ord_estimate_hdr WHERE ord_no = @ord_no)
        UPDATE tbl_ser_ord_estimate_hdr
        SET sw_ver_old = @sw_ver_old, sw_ver_new = @sw_ver_new, ser_code = @ser_code, ser_level = @ser_level,
            maintenance_disc = @maintenance_disc, wksp_charge = @wksp_charge, labour_charge = @labour_charge,
            total_spares_charge = @total_spares_charge, custm_approved = @custm_approved,
            qlty_failed_count = @qlty_failed_count, ime_status = @ime_status, tech_rmk = @tech_rmk,
            tech_ime_rmk = @tech_ime_rmk, supervisor_rmk = @supervisor_rmk, callcenter_rmk = @callcenter_rmk,
            qlty_rmk = @qlty_rmk, sticker_Y_N = @sticker_Y_N, loc_code = @loc_code, user_code = @user_code,
            upd_by = @user_code, upd_dt = getdate()
        WHERE ord_no = @ord_no
    ELSE
        INSERT INTO tbl_ser_ord_estimate_hdr (ord_no, sw_ver_old, sw_ver_new, ser_code, ser_level, maintenance_disc,
            wksp_charge, labour_charge, total_spares_charge, custm_approved, qlty_failed_count, ime_status, tech_rmk,
            tech_ime_rmk, supervisor_rmk, callcenter_rmk, qlty_rmk, sticker_Y_N, loc_code, user_code, created_by, upd_by)
        VALUES (@ord_no, @sw_ver_old, @sw_ver_new, @ser_code, @ser_level, @maintenance_disc,
            @wksp_charge, @labour_charge, @total_spares_charge, @custm_approved, @qlty_failed_count, @ime_status, @tech_rmk,
            @tech_ime_rmk, @supervisor_rmk, @callcenter_rmk, @qlty_rmk, @sticker_Y_N, @loc_code, @user_code, @user_code, @user_code)
    INSERT INTO tbl_ser_ord_estimate_det (ord_no, line_no, sympt_code, fault_code, part_code, key_repair,
        qty_estimate, qty_received, spares_charge, CCT, repair_module, chargeable, show_in_bill, billing_type,
        model_code, loc_code, created_by, upd_by)
    VALUES (@ord_no, @line_no, @sympt_code, @fault_code, @part_code, @key_repair,
        @qty_estimate, @qty_received, @spares_charge, @CCT, @repair_module, @chargeable, @show_in_bill, @billing_type,
        @model_code, @loc_code, @user_code, @user_code)
    IF @mobile_slno <> ''
        UPDATE tbl_gen_warranty SET void_wty = @void_wty, upd_by = @user_code, upd_dt = getdate()
        WHERE mobile_slno = @mobile_slno
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order SET status = @Status_New WHERE ord_no = @ord_no
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- Saves a repair estimate, reception, level 1 (RecInsertSOEstimateData): only while the order stands at @Status (else nothing is
-- written and no row counts); writes the header, adds the line, the warranty's void flag
-- for @mobile_slno, and moves the order to @Status_New with a new status row when it differs.
CREATE PROCEDURE spr_Rec_Insert_SO_Estimate
    @ord_no varchar(30), @sw_ver_old varchar(100), @sw_ver_new varchar(100), @ser_code varchar(20), @ser_level varchar(10),
    @maintenance_disc decimal(18,3), @wksp_charge decimal(18,3), @labour_charge decimal(18,3),
    @total_spares_charge decimal(18,3), @custm_approved char(1), @qlty_failed_count int, @ime_status varchar(10),
    @tech_rmk varchar(500), @tech_ime_rmk varchar(500), @supervisor_rmk varchar(500), @callcenter_rmk varchar(500),
    @qlty_rmk varchar(500), @sticker_Y_N char(1), @loc_code varchar(20), @user_code varchar(20),
    @line_no int, @sympt_code varchar(20), @fault_code varchar(20), @part_code varchar(35), @key_repair varchar(10),
    @qty_estimate int, @qty_received int, @spares_charge decimal(18,3), @CCT varchar(30), @repair_module varchar(30),
    @chargeable char(1), @show_in_bill char(1), @billing_type char(1), @model_code varchar(20),
    @Status int, @Status_New int, @Department varchar(50), @IMETCode varchar(20),
    @WorkshopRem varchar(500), @void_wty char(1) = '', @mobile_slno varchar(30) = ''
AS
    EXEC spr_Insert_SO_Estimate @ord_no, @sw_ver_old, @sw_ver_new, @ser_code, @ser_level, @maintenance_disc,
        @wksp_charge, @labour_charge, @total_spares_charge, @custm_approved, @qlty_failed_count, @ime_status,
        @tech_rmk, @tech_ime_rmk, @supervisor_rmk, @callcenter_rmk, @qlty_rmk, @sticker_Y_N, @loc_code,
        @user_code, @line_no, @sympt_code, @fault_code, @part_code, @key_repair, @qty_estimate,
        @qty_received, @spares_charge, @CCT, @repair_module, @chargeable, @show_in_bill, @billing_type,
        @model_code, @Status, @Status_New, @Department, @IMETCode, @WorkshopRem, @void_wty, @mobile_slno
GO

-- Saves a repair estimate, workshop, level 2 (InsertSOEstimateData_Level2): only while the order stands at @Status (else nothing is
-- written and no row counts); writes the header, adds the line, the warranty's void flag
-- for @mobile_slno, and moves the order to @Status_New with a new status row when it differs.
CREATE PROCEDURE spr_Insert_SO_Estimate_Level2
    @ord_no varchar(30), @sw_ver_old varchar(100), @sw_ver_new varchar(100), @ser_code varchar(20), @ser_level varchar(10),
    @maintenance_disc decimal(18,3), @wksp_charge decimal(18,3), @labour_charge decimal(18,3),
    @total_spares_charge decimal(18,3), @custm_approved char(1), @qlty_approved_status char(1), @qlty_failed_count int, @ime_status varchar(10),
    @tech_rmk varchar(500), @tech_ime_rmk varchar(500), @supervisor_rmk varchar(500), @callcenter_rmk varchar(500),
    @qlty_rmk varchar(500), @sticker_Y_N char(1), @loc_code varchar(20), @user_code varchar(20),
    @line_no int, @sympt_code varchar(20), @fault_code varchar(20), @part_code varchar(35), @key_repair varchar(10),
    @qty_estimate int, @qty_received int, @spares_charge decimal(18,3), @CCT varchar(30), @repair_module varchar(30),
    @chargeable char(1), @show_in_bill char(1), @billing_type char(1), @model_code varchar(20),
    @Status int, @Status_New int, @Department varchar(50), @IMETCode varchar(20),
    @wksp_rmk varchar(500), @fcc_set varchar(10), @void_wty char(1), @mobile_slno varchar(30)
AS
    UPDATE tbl_ser_order SET wksp_rmk = @wksp_rmk, upd_by = @user_code, upd_dt = getdate(),
        qlty_approved_status = @qlty_approved_status
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    IF @IMETCode <> ''
        UPDATE tbl_ser_order SET ime_tech_code = @IMETCode WHERE ord_no = @ord_no
    IF EXISTS (SELECT ord_no FROM tbl_ser_ord_estimate_hdr WHERE ord_no = @ord_no)
        UPDATE tbl_ser_ord_estimate_hdr
        SET sw_ver_old = @sw_ver_old, sw_ver_new = @sw_ver_new, ser_code = @ser_code, ser_level = @ser_level,
            maintenance_disc = @maintenance_disc, wksp_charge = @wksp_charge, labour_charge = @labour_charge,
            total_spares_charge = @total_spares_charge, custm_approved = @custm_approved,
            qlty_failed_count = @qlty_failed_count, ime_status = @ime_status, tech_rmk = @tech_rmk,
            tech_ime_rmk = @tech_ime_rmk, supervisor_rmk = @supervisor_rmk, callcenter_rmk = @callcenter_rmk,
            qlty_rmk = @qlty_rmk, sticker_Y_N = @sticker_Y_N, loc_code = @loc_code, user_code = @user_code,
            upd_by = @user_code, upd_dt = getdate()
        WHERE ord_no = @ord_no
    ELSE
        INSERT INTO tbl_ser_ord_estimate_hdr (ord_no, sw_ver_old, sw_ver_new, ser_code, ser_level, maintenance_disc,
            wksp_charge, labour_charge, total_spares_charge, custm_approved, qlty_failed_count, ime_status, tech_rmk,
            tech_ime_rmk, supervisor_rmk, callcenter_rmk, qlty_rmk, sticker_Y_N, loc_code, user_code, created_by, upd_by)
        VALUES (@ord_no, @sw_ver_old, @sw_ver_new, @ser_code, @ser_level, @maintenance_disc,
            @wksp_charge, @labour_charge, @total_spares_charge, @custm_approved, @qlty_failed_count, @ime_status, @tech_rmk,
            @tech_ime_rmk, @supervisor_rmk, @callcenter_rmk, @qlty_rmk, @sticker_Y_N, @loc_code, @user_code, @user_code, @user_code)
    INSERT INTO tbl_ser_ord_estimate_det (ord_no, line_no, sympt_code, fault_code, part_code, key_repair,
        qty_estimate, qty_received, spares_charge, CCT, repair_module, chargeable, show_in_bill, billing_type,
        model_code, loc_code, created_by, upd_by)
    VALUES (@ord_no, @line_no, @sympt_code, @fault_code, @part_code, @key_repair,
        @qty_estimate, @qty_received, @spares_charge, @CCT, @repair_module, @chargeable, @show_in_bill, @billing_type,
        @model_code, @loc_code, @user_code, @user_code)
    IF @mobile_slno <> ''
        UPDATE tbl_gen_warranty SET void_wty = @void_wty, fcc_set = @fcc_set, upd_by = @user_code, upd_dt = getdate()
        WHERE mobile_slno = @mobile_slno
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order SET status = @Status_New WHERE ord_no = @ord_no
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- Saves a repair estimate, reception, level 2 (RecInsertSOEstimateData_Level2): only while the order stands at @Status (else nothing is
-- written and no row counts); writes the header, adds the line, the warranty's void flag
-- for @mobile_slno, and moves the order to @Status_New with a new status row when it differs.
CREATE PROCEDURE spr_Rec_Insert_SO_Estimate_Level2
    @ord_no varchar(30), @sw_ver_old varchar(100), @sw_ver_new varchar(100), @ser_code varchar(20), @ser_level varchar(10),
    @maintenance_disc decimal(18,3), @wksp_charge decimal(18,3), @labour_charge decimal(18,3),
    @total_spares_charge decimal(18,3), @custm_approved char(1), @qlty_approved_status char(1), @qlty_failed_count int, @ime_status varchar(10),
    @tech_rmk varchar(500), @tech_ime_rmk varchar(500), @supervisor_rmk varchar(500), @callcenter_rmk varchar(500),
    @qlty_rmk varchar(500), @sticker_Y_N char(1), @loc_code varchar(20), @user_code varchar(20),
    @line_no int, @sympt_code varchar(20), @fault_code varchar(20), @part_code varchar(35), @key_repair varchar(10),
    @qty_estimate int, @qty_received int, @spares_charge decimal(18,3), @CCT varchar(30), @repair_module varchar(30),
    @chargeable char(1), @show_in_bill char(1), @billing_type char(1), @model_code varchar(20),
    @Status int, @Status_New int, @Department varchar(50), @IMETCode varchar(20),
    @wksp_rmk varchar(500), @fcc_set varchar(10), @void_wty char(1), @mobile_slno varchar(30)
AS
    EXEC spr_Insert_SO_Estimate_Level2 @ord_no, @sw_ver_old, @sw_ver_new, @ser_code, @ser_level,
        @maintenance_disc, @wksp_charge, @labour_charge, @total_spares_charge, @custm_approved,
        @qlty_approved_status, @qlty_failed_count, @ime_status, @tech_rmk, @tech_ime_rmk, @supervisor_rmk,
        @callcenter_rmk, @qlty_rmk, @sticker_Y_N, @loc_code, @user_code, @line_no, @sympt_code, @fault_code,
        @part_code, @key_repair, @qty_estimate, @qty_received, @spares_charge, @CCT, @repair_module,
        @chargeable, @show_in_bill, @billing_type, @model_code, @Status, @Status_New, @Department, @IMETCode,
        @wksp_rmk, @fcc_set, @void_wty, @mobile_slno
GO

-- Saves a repair estimate, level 2 (InsertSOEstimateData_Level2_): only while the order stands at @Status (else nothing is
-- written and no row counts); writes the header, adds the line, the warranty's void flag
-- for @mobile_slno, and moves the order to @Status_New with a new status row when it differs.
CREATE PROCEDURE spr_Insert_SO_Estimate_Level2_
    @ord_no varchar(30), @sw_ver_old varchar(100), @sw_ver_new varchar(100), @ser_code varchar(20), @ser_level varchar(10),
    @maintenance_disc decimal(18,3), @wksp_charge decimal(18,3), @labour_charge decimal(18,3),
    @total_spares_charge decimal(18,3), @custm_approved char(1), @qlty_approved_status char(1), @qlty_failed_count int, @ime_status varchar(10),
    @tech_rmk varchar(500), @tech_ime_rmk varchar(500), @supervisor_rmk varchar(500), @callcenter_rmk varchar(500),
    @qlty_rmk varchar(500), @sticker_Y_N char(1), @loc_code varchar(20), @user_code varchar(20),
    @line_no int, @sympt_code varchar(20), @fault_code varchar(20), @part_code varchar(35), @key_repair varchar(10),
    @qty_estimate int, @qty_received int, @spares_charge decimal(18,3), @CCT varchar(30), @repair_module varchar(30),
    @chargeable char(1), @show_in_bill char(1), @billing_type char(1), @model_code varchar(20),
    @Status int, @Status_New int, @Department varchar(50), @IMETCode varchar(20),
    @wksp_rmk varchar(500), @fcc_set varchar(10), @void_wty char(1), @mobile_slno varchar(30)
AS
    EXEC spr_Insert_SO_Estimate_Level2 @ord_no, @sw_ver_old, @sw_ver_new, @ser_code, @ser_level,
        @maintenance_disc, @wksp_charge, @labour_charge, @total_spares_charge, @custm_approved,
        @qlty_approved_status, @qlty_failed_count, @ime_status, @tech_rmk, @tech_ime_rmk, @supervisor_rmk,
        @callcenter_rmk, @qlty_rmk, @sticker_Y_N, @loc_code, @user_code, @line_no, @sympt_code, @fault_code,
        @part_code, @key_repair, @qty_estimate, @qty_received, @spares_charge, @CCT, @repair_module,
        @chargeable, @show_in_bill, @billing_type, @model_code, @Status, @Status_New, @Department, @IMETCode,
        @wksp_rmk, @fcc_set, @void_wty, @mobile_slno
GO

-- Changes a repair estimate, workshop, level 1 (UpdateSOEstimateData): only while the order stands at @Status (else nothing is
-- written and no row counts); writes the header, changes the line (or adds it when new), the warranty's void flag
-- for @mobile_slno, and moves the order to @Status_New with a new status row when it differs.
CREATE PROCEDURE spr_Update_SO_Estimate
    @ord_no varchar(30), @sw_ver_old varchar(100), @sw_ver_new varchar(100), @ser_code varchar(20), @ser_level varchar(10),
    @maintenance_disc decimal(18,3), @wksp_charge decimal(18,3), @labour_charge decimal(18,3),
    @total_spares_charge decimal(18,3), @custm_approved char(1), @qlty_failed_count int, @ime_status varchar(10),
    @tech_rmk varchar(500), @tech_ime_rmk varchar(500), @supervisor_rmk varchar(500), @callcenter_rmk varchar(500),
    @qlty_rmk varchar(500), @sticker_Y_N char(1), @loc_code varchar(20), @user_code varchar(20),
    @line_no int, @sympt_code varchar(20), @fault_code varchar(20), @part_code varchar(35), @key_repair varchar(10),
    @qty_estimate int, @qty_received int, @spares_charge decimal(18,3), @CCT varchar(30), @repair_module varchar(30),
    @chargeable char(1), @show_in_bill char(1), @billing_type char(1), @model_code varchar(20),
    @Status int, @Status_New int, @Department varchar(50), @IMETCode varchar(20),
    @fcc_set varchar(10) = '', @void_wty char(1) = '', @mobile_slno varchar(30) = '', @WorkshopRem varchar(500) = '',
    @delivery_From varchar(20) = ''
AS
    UPDATE tbl_ser_order SET wksp_rmk = @WorkshopRem, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    IF @IMETCode <> ''
        UPDATE tbl_ser_order SET ime_tech_code = @IMETCode WHERE ord_no = @ord_no
    IF @delivery_From <> ''
        UPDATE tbl_ser_order SET loc_code_deliv = @delivery_From WHERE ord_no = @ord_no
    IF EXISTS (SELECT ord_no FROM tbl_ser_ord_estimate_hdr WHERE ord_no = @ord_no)
        UPDATE tbl_ser_ord_estimate_hdr
        SET sw_ver_old = @sw_ver_old, sw_ver_new = @sw_ver_new, ser_code = @ser_code, ser_level = @ser_level,
            maintenance_disc = @maintenance_disc, wksp_charge = @wksp_charge, labour_charge = @labour_charge,
            total_spares_charge = @total_spares_charge, custm_approved = @custm_approved,
            qlty_failed_count = @qlty_failed_count, ime_status = @ime_status, tech_rmk = @tech_rmk,
            tech_ime_rmk = @tech_ime_rmk, supervisor_rmk = @supervisor_rmk, callcenter_rmk = @callcenter_rmk,
            qlty_rmk = @qlty_rmk, sticker_Y_N = @sticker_Y_N, loc_code = @loc_code, user_code = @user_code,
            upd_by = @user_code, upd_dt = getdate()
        WHERE ord_no = @ord_no
    ELSE
        INSERT INTO tbl_ser_ord_estimate_hdr (ord_no, sw_ver_old, sw_ver_new, ser_code, ser_level, maintenance_disc,
            wksp_charge, labour_charge, total_spares_charge, custm_approved, qlty_failed_count, ime_status, tech_rmk,
            tech_ime_rmk, supervisor_rmk, callcenter_rmk, qlty_rmk, sticker_Y_N, loc_code, user_code, created_by, upd_by)
        VALUES (@ord_no, @sw_ver_old, @sw_ver_new, @ser_code, @ser_level, @maintenance_disc,
            @wksp_charge, @labour_charge, @total_spares_charge, @custm_approved, @qlty_failed_count, @ime_status, @tech_rmk,
            @tech_ime_rmk, @supervisor_rmk, @callcenter_rmk, @qlty_rmk, @sticker_Y_N, @loc_code, @user_code, @user_code, @user_code)
    IF EXISTS (SELECT ord_no FROM tbl_ser_ord_estimate_det WHERE ord_no = @ord_no AND line_no = @line_no)
        UPDATE tbl_ser_ord_estimate_det
        SET sympt_code = @sympt_code, fault_code = @fault_code, part_code = @part_code, key_repair = @key_repair,
            qty_estimate = @qty_estimate, qty_received = @qty_received, spares_charge = @spares_charge, CCT = @CCT,
            repair_module = @repair_module, chargeable = @chargeable, show_in_bill = @show_in_bill,
            billing_type = @billing_type, model_code = @model_code, active = 'Y', loc_code = @loc_code,
            upd_by = @user_code, upd_dt = getdate()
        WHERE ord_no = @ord_no AND line_no = @line_no
    ELSE
        INSERT INTO tbl_ser_ord_estimate_det (ord_no, line_no, sympt_code, fault_code, part_code, key_repair,
            qty_estimate, qty_received, spares_charge, CCT, repair_module, chargeable, show_in_bill, billing_type,
            model_code, loc_code, created_by, upd_by)
        VALUES (@ord_no, @line_no, @sympt_code, @fault_code, @part_code, @key_repair,
            @qty_estimate, @qty_received, @spares_charge, @CCT, @repair_module, @chargeable, @show_in_bill, @billing_type,
            @model_code, @loc_code, @user_code, @user_code)
    IF @mobile_slno <> ''
        UPDATE tbl_gen_warranty SET void_wty = @void_wty, fcc_set = @fcc_set, upd_by = @user_code, upd_dt = getdate()
        WHERE mobile_slno = @mobile_slno
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order SET status = @Status_New WHERE ord_no = @ord_no
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- Changes a repair estimate, reception, level 1 (RecUpdateSOEstimateData): only while the order stands at @Status (else nothing is
-- written and no row counts); writes the header, changes the line (or adds it when new), the warranty's void flag
-- for @mobile_slno, and moves the order to @Status_New with a new status row when it differs.
CREATE PROCEDURE spr_RecUpdate_SO_Estimate
    @ord_no varchar(30), @sw_ver_old varchar(100), @sw_ver_new varchar(100), @ser_code varchar(20), @ser_level varchar(10),
    @maintenance_disc decimal(18,3), @wksp_charge decimal(18,3), @labour_charge decimal(18,3),
    @total_spares_charge decimal(18,3), @custm_approved char(1), @qlty_failed_count int, @ime_status varchar(10),
    @tech_rmk varchar(500), @tech_ime_rmk varchar(500), @supervisor_rmk varchar(500), @callcenter_rmk varchar(500),
    @qlty_rmk varchar(500), @sticker_Y_N char(1), @loc_code varchar(20), @user_code varchar(20),
    @line_no int, @sympt_code varchar(20), @fault_code varchar(20), @part_code varchar(35), @key_repair varchar(10),
    @qty_estimate int, @qty_received int, @spares_charge decimal(18,3), @CCT varchar(30), @repair_module varchar(30),
    @chargeable char(1), @show_in_bill char(1), @billing_type char(1), @model_code varchar(20),
    @Status int, @Status_New int, @Department varchar(50), @IMETCode varchar(20),
    @fcc_set varchar(10) = '', @void_wty char(1) = '', @mobile_slno varchar(30) = '', @WorkshopRem varchar(500) = '',
    @delivery_From varchar(20) = ''
AS
    EXEC spr_Update_SO_Estimate @ord_no, @sw_ver_old, @sw_ver_new, @ser_code, @ser_level, @maintenance_disc,
        @wksp_charge, @labour_charge, @total_spares_charge, @custm_approved, @qlty_failed_count, @ime_status,
        @tech_rmk, @tech_ime_rmk, @supervisor_rmk, @callcenter_rmk, @qlty_rmk, @sticker_Y_N, @loc_code,
        @user_code, @line_no, @sympt_code, @fault_code, @part_code, @key_repair, @qty_estimate,
        @qty_received, @spares_charge, @CCT, @repair_module, @chargeable, @show_in_bill, @billing_type,
        @model_code, @Status, @Status_New, @Department, @IMETCode, @fcc_set, @void_wty, @mobile_slno,
        @WorkshopRem, @delivery_From
GO

-- Changes a repair estimate, workshop, level 2 (UpdateSOEstimateData_Level2): only while the order stands at @Status (else nothing is
-- written and no row counts); writes the header, changes the line (or adds it when new), the warranty's void flag
-- for @mobile_slno, and moves the order to @Status_New with a new status row when it differs.
CREATE PROCEDURE spr_Update_SO_Estimate_Level2
    @ord_no varchar(30), @sw_ver_old varchar(100), @sw_ver_new varchar(100), @ser_code varchar(20), @ser_level varchar(10),
    @maintenance_disc decimal(18,3), @wksp_charge decimal(18,3), @labour_charge decimal(18,3),
    @total_spares_charge decimal(18,3), @custm_approved char(1), @qlty_approved_status char(1), @qlty_failed_count int, @ime_status varchar(10),
    @tech_rmk varchar(500), @tech_ime_rmk varchar(500), @supervisor_rmk varchar(500), @callcenter_rmk varchar(500),
    @qlty_rmk varchar(500), @sticker_Y_N char(1), @loc_code varchar(20), @user_code varchar(20),
    @line_no int, @sympt_code varchar(20), @fault_code varchar(20), @part_code varchar(35), @key_repair varchar(10),
    @qty_estimate int, @qty_received int, @spares_charge decimal(18,3), @CCT varchar(30), @repair_module varchar(30),
    @chargeable char(1), @show_in_bill char(1), @billing_type char(1), @model_code varchar(20),
    @Status int, @Status_New int, @Department varchar(50), @IMETCode varchar(20),
    @fcc_set varchar(10) = '', @void_wty char(1) = '', @mobile_slno varchar(30) = '', @wksp_rmk varchar(500) = ''
AS
    UPDATE tbl_ser_order SET wksp_rmk = @wksp_rmk, upd_by = @user_code, upd_dt = getdate(),
        qlty_approved_status = @qlty_approved_status
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    IF @IMETCode <> ''
        UPDATE tbl_ser_order SET ime_tech_code = @IMETCode WHERE ord_no = @ord_no
    IF EXISTS (SELECT ord_no FROM tbl_ser_ord_estimate_hdr WHERE ord_no = @ord_no)
        UPDATE tbl_ser_ord_estimate_hdr
        SET sw_ver_old = @sw_ver_old, sw_ver_new = @sw_ver_new, ser_code = @ser_code, ser_level = @ser_level,
            maintenance_disc = @maintenance_disc, wksp_charge = @wksp_charge, labour_charge = @labour_charge,
            total_spares_charge = @total_spares_charge, custm_approved = @custm_approved,
            qlty_failed_count = @qlty_failed_count, ime_status = @ime_status, tech_rmk = @tech_rmk,
            tech_ime_rmk = @tech_ime_rmk, supervisor_rmk = @supervisor_rmk, callcenter_rmk = @callcenter_rmk,
            qlty_rmk = @qlty_rmk, sticker_Y_N = @sticker_Y_N, loc_code = @loc_code, user_code = @user_code,
            upd_by = @user_code, upd_dt = getdate()
        WHERE ord_no = @ord_no
    ELSE
        INSERT INTO tbl_ser_ord_estimate_hdr (ord_no, sw_ver_old, sw_ver_new, ser_code, ser_level, maintenance_disc,
            wksp_charge, labour_charge, total_spares_charge, custm_approved, qlty_failed_count, ime_status, tech_rmk,
            tech_ime_rmk, supervisor_rmk, callcenter_rmk, qlty_rmk, sticker_Y_N, loc_code, user_code, created_by, upd_by)
        VALUES (@ord_no, @sw_ver_old, @sw_ver_new, @ser_code, @ser_level, @maintenance_disc,
            @wksp_charge, @labour_charge, @total_spares_charge, @custm_approved, @qlty_failed_count, @ime_status, @tech_rmk,
            @tech_ime_rmk, @supervisor_rmk, @callcenter_rmk, @qlty_rmk, @sticker_Y_N, @loc_code, @user_code, @user_code, @user_code)
    IF EXISTS (SELECT ord_no FROM tbl_ser_ord_estimate_det WHERE ord_no = @ord_no AND line_no = @line_no)
        UPDATE tbl_ser_ord_estimate_det
        SET sympt_code = @sympt_code, fault_code = @fault_code, part_code = @part_code, key_repair = @key_repair,
            qty_estimate = @qty_estimate, qty_received = @qty_received, spares_charge = @spares_charge, CCT = @CCT,
            repair_module = @repair_module, chargeable = @chargeable, show_in_bill = @show_in_bill,
            billing_type = @billing_type, model_code = @model_code, active = 'Y', loc_code = @loc_code,
            upd_by = @user_code, upd_dt = getdate()
        WHERE ord_no = @ord_no AND line_no = @line_no
    ELSE
        INSERT INTO tbl_ser_ord_estimate_det (ord_no, line_no, sympt_code, fault_code, part_code, key_repair,
            qty_estimate, qty_received, spares_charge, CCT, repair_module, chargeable, show_in_bill, billing_type,
            model_code, loc_code, created_by, upd_by)
        VALUES (@ord_no, @line_no, @sympt_code, @fault_code, @part_code, @key_repair,
            @qty_estimate, @qty_received, @spares_charge, @CCT, @repair_module, @chargeable, @show_in_bill, @billing_type,
            @model_code, @loc_code, @user_code, @user_code)
    IF @mobile_slno <> ''
        UPDATE tbl_gen_warranty SET void_wty = @void_wty, fcc_set = @fcc_set, upd_by = @user_code, upd_dt = getdate()
        WHERE mobile_slno = @mobile_slno
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order SET status = @Status_New WHERE ord_no = @ord_no
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- Changes a repair estimate, reception, level 2 (RecUpdateSOEstimateData_Level2): only while the order stands at @Status (else nothing is
-- written and no row counts); writes the header, changes the line (or adds it when new), the warranty's void flag
-- for @mobile_slno, and moves the order to @Status_New with a new status row when it differs.
CREATE PROCEDURE spr_Rec_Update_SO_Estimate_Level2
    @ord_no varchar(30), @sw_ver_old varchar(100), @sw_ver_new varchar(100), @ser_code varchar(20), @ser_level varchar(10),
    @maintenance_disc decimal(18,3), @wksp_charge decimal(18,3), @labour_charge decimal(18,3),
    @total_spares_charge decimal(18,3), @custm_approved char(1), @qlty_approved_status char(1), @qlty_failed_count int, @ime_status varchar(10),
    @tech_rmk varchar(500), @tech_ime_rmk varchar(500), @supervisor_rmk varchar(500), @callcenter_rmk varchar(500),
    @qlty_rmk varchar(500), @sticker_Y_N char(1), @loc_code varchar(20), @user_code varchar(20),
    @line_no int, @sympt_code varchar(20), @fault_code varchar(20), @part_code varchar(35), @key_repair varchar(10),
    @qty_estimate int, @qty_received int, @spares_charge decimal(18,3), @CCT varchar(30), @repair_module varchar(30),
    @chargeable char(1), @show_in_bill char(1), @billing_type char(1), @model_code varchar(20),
    @Status int, @Status_New int, @Department varchar(50), @IMETCode varchar(20),
    @fcc_set varchar(10) = '', @void_wty char(1) = '', @mobile_slno varchar(30) = '', @wksp_rmk varchar(500) = ''
AS
    EXEC spr_Update_SO_Estimate_Level2 @ord_no, @sw_ver_old, @sw_ver_new, @ser_code, @ser_level,
        @maintenance_disc, @wksp_charge, @labour_charge, @total_spares_charge, @custm_approved,
        @qlty_approved_status, @qlty_failed_count, @ime_status, @tech_rmk, @tech_ime_rmk, @supervisor_rmk,
        @callcenter_rmk, @qlty_rmk, @sticker_Y_N, @loc_code, @user_code, @line_no, @sympt_code, @fault_code,
        @part_code, @key_repair, @qty_estimate, @qty_received, @spares_charge, @CCT, @repair_module,
        @chargeable, @show_in_bill, @billing_type, @model_code, @Status, @Status_New, @Department, @IMETCode,
        @fcc_set, @void_wty, @mobile_slno, @wksp_rmk
GO

-- The status moves below act only on an order standing at @Status (otherwise nothing is written
-- and no row counts): the order goes to @Status_New and, when that differs, its open status row
-- is closed and a new one opened for the user, department and location.


-- A workshop status move (UpdateStatus, updateAcceptDriverShowroom); a non-empty @IMETCode
-- names the order's IME technician. The row of status 20 (waiting for quality) has no user
-- until quality moves the order on, which writes its user there (listSOQuality reads this).
CREATE PROCEDURE spr_Update_SO_Tech
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @UserCode varchar(20),
    @LocCode varchar(20),
    @Department varchar(50),
    @IMETCode varchar(20) = ''
AS
    UPDATE tbl_ser_order SET ime_tech_code = CASE WHEN @IMETCode <> '' THEN @IMETCode ELSE ime_tech_code END,
        status = @Status_New, upd_by = @UserCode, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate(), user_code = CASE WHEN status = 20 THEN @UserCode ELSE user_code END WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), CASE WHEN @Status_New = 20 THEN NULL ELSE @UserCode END, @Department, @LocCode
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- A logistics status move (UpdateLogisticsStatus)
CREATE PROCEDURE spr_Update_SO_Logistics
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @UserCode varchar(20),
    @LocCode varchar(20),
    @Department varchar(50)
AS
    UPDATE tbl_ser_order SET status = @Status_New, upd_by = @UserCode, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @UserCode, @Department, @LocCode
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- The IME technician's remark and result on an estimate, with a status move (UpdateSOEstimateData_IME)
CREATE PROCEDURE spr_Update_SO_Estimate_IME
    @ord_no varchar(30),
    @tech_ime_rmk varchar(500),
    @ime_status varchar(10),
    @Status int,
    @Status_New int,
    @Department varchar(50),
    @loc_code varchar(20),
    @user_code varchar(20)
AS
    UPDATE tbl_ser_order SET status = @Status_New, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    UPDATE tbl_ser_ord_estimate_hdr SET tech_ime_rmk = @tech_ime_rmk, ime_status = @ime_status, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- The quality check of a repair: remark, failures and sticker on the estimate, the order's
-- approval, with a status move (UpdateSOEstimateData_Quality); status 20 rows as in spr_Update_SO_Tech
CREATE PROCEDURE spr_Update_SO_Estimate_Quality
    @ord_no varchar(30),
    @qlty_rmk varchar(500),
    @qlty_approved_status char(1),
    @qlty_failed_count int,
    @sticker_Y_N char(1),
    @Status int,
    @Status_New int,
    @Department varchar(50),
    @loc_code varchar(20),
    @user_code varchar(20)
AS
    UPDATE tbl_ser_order SET qlty_approved_status = @qlty_approved_status, status = @Status_New, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    UPDATE tbl_ser_ord_estimate_hdr SET qlty_rmk = @qlty_rmk, qlty_failed_count = @qlty_failed_count, sticker_Y_N = @sticker_Y_N, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate(), user_code = CASE WHEN status = 20 THEN @user_code ELSE user_code END WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), CASE WHEN @Status_New = 20 THEN NULL ELSE @user_code END, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- The customer's answer to an estimate taken by the call centre, with a status move; a
-- non-empty @delivery_From is where the phone is to be delivered (UpdateSOEstimateData_CallCenter)
CREATE PROCEDURE spr_Update_SO_Estimate_CallCenter
    @ord_no varchar(30),
    @callcenter_rmk varchar(500),
    @custm_approved char(1),
    @delivery_From varchar(20),
    @Status int,
    @Status_New int,
    @Department varchar(50),
    @loc_code varchar(20),
    @user_code varchar(20)
AS
    UPDATE tbl_ser_order SET loc_code_deliv = CASE WHEN @delivery_From <> '' THEN @delivery_From ELSE loc_code_deliv END,
        status = @Status_New, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    UPDATE tbl_ser_ord_estimate_hdr
    SET callcenter_rmk = @callcenter_rmk, custm_approved = @custm_approved, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- A showroom hands orders to a forward driver (updateAllocateDriverShowroom)
CREATE PROCEDURE spr_Update_Driver_Showroom
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @loc_code varchar(20),
    @user_code varchar(20),
    @Department varchar(50),
    @IMETCode varchar(20) = '',
    @drv_code varchar(20)
AS
    UPDATE tbl_ser_order SET fwd_drv = @drv_code, fwd_drv_alloc_dt = getdate(), status = @Status_New, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- The workshop's logistics takes in what a forward driver brings (updateAcceptDriverLogistic)
CREATE PROCEDURE spr_Accept_Driver_Logistic
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @loc_code varchar(20),
    @user_code varchar(20),
    @Department varchar(50),
    @IMETCode varchar(20) = '',
    @logisticsremarks varchar(500)
AS
    UPDATE tbl_ser_order SET logistic_rmk = @logisticsremarks, logistic_in_dt = getdate(), status = @Status_New, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- The workshop hands repaired orders to a return driver; a non-empty @airways_bill is
-- kept as the order's bill number (updateAllocateDriverLogistic)
CREATE PROCEDURE spr_Update_Driver_Logistic
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @loc_code varchar(20),
    @user_code varchar(20),
    @Department varchar(50),
    @IMETCode varchar(20) = '',
    @drv_code varchar(20),
    @airways_bill varchar(20) = ''
AS
    UPDATE tbl_ser_order SET ret_drv = @drv_code, logistic_out_dt = getdate(),
        bt_no = CASE WHEN @airways_bill <> '' THEN @airways_bill ELSE bt_no END, status = @Status_New, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- Gives an order to a technician, as a new allocation awaiting his acceptance; @prod_code is the
-- allocation's product code and a @deliv_dt the order's new delivery date (updateAllocateTechnicianLogistic)
CREATE PROCEDURE spr_Allocate_Technician_Logistic
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @loc_code varchar(20),
    @user_code varchar(20),
    @Department varchar(50),
    @IMETCode varchar(20) = '',
    @technician varchar(20),
    @prod_code varchar(35) = '',
    @deliv_dt datetime = NULL
AS
    UPDATE tbl_ser_order SET tech_code = @technician, deliv_date = ISNULL(@deliv_dt, deliv_date),
        status = @Status_New, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    INSERT INTO tbl_ser_order_alloc (ord_no, tech_code, tech_accept, alloc_count, product_code)
    SELECT @ord_no, @technician, 'N', ISNULL(MAX(alloc_count), 0) + 1, @prod_code FROM tbl_ser_order_alloc WHERE ord_no = @ord_no
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- Gives an order to a technician, as a new allocation awaiting his acceptance; @prod_code is the
-- allocation's product code and a @deliv_dt the order's new delivery date (RecupdateAllocateTechnicianLogistic)
CREATE PROCEDURE spr_Rec_Allocate_Technician_Logistic
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @loc_code varchar(20),
    @user_code varchar(20),
    @Department varchar(50),
    @IMETCode varchar(20) = '',
    @technician varchar(20),
    @prod_code varchar(35) = '',
    @deliv_dt datetime = NULL
AS
    EXEC spr_Allocate_Technician_Logistic @ord_no, @Status, @Status_New, @loc_code, @user_code, @Department,
        @IMETCode, @technician, @prod_code, @deliv_dt
GO

-- Gives an order to another technician (updateReallocateTechnicianLogistic)
CREATE PROCEDURE spr_Reallocate_Technician
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @loc_code varchar(20),
    @user_code varchar(20),
    @Department varchar(50),
    @IMETCode varchar(20) = '',
    @technician varchar(20),
    @deliv_dt datetime = NULL
AS
    UPDATE tbl_ser_order SET tech_code = @technician, deliv_date = ISNULL(@deliv_dt, deliv_date), status = @Status_New, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    INSERT INTO tbl_ser_order_alloc (ord_no, tech_code, tech_accept, alloc_count)
    SELECT @ord_no, @technician, 'N', ISNULL(MAX(alloc_count), 0) + 1 FROM tbl_ser_order_alloc WHERE ord_no = @ord_no
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- The technician accepts his latest allocation, with his comments (updateAcceptTechnician)
CREATE PROCEDURE spr_Technician_Accept
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @loc_code varchar(20),
    @user_code varchar(20),
    @Department varchar(50),
    @IMETCode varchar(20) = '',
    @techaccept char(1),
    @techniciancomments varchar(500)
AS
    UPDATE tbl_ser_order SET wksp_rmk = @techniciancomments, status = @Status_New, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    UPDATE tbl_ser_order_alloc SET tech_accept = 'Y'
    WHERE ord_no = @ord_no AND alloc_count = (SELECT MAX(alloc_count) FROM tbl_ser_order_alloc WHERE ord_no = @ord_no)
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- The technician accepts his latest allocation, with his comments (RecupdateAcceptTechnician)
CREATE PROCEDURE spr_Rec_Technician_Accept
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @loc_code varchar(20),
    @user_code varchar(20),
    @Department varchar(50),
    @IMETCode varchar(20) = '',
    @techaccept char(1),
    @techniciancomments varchar(500)
AS
    EXEC spr_Technician_Accept @ord_no, @Status, @Status_New, @loc_code, @user_code, @Department, @IMETCode,
        @techaccept, @techniciancomments
GO

-- The technician turns down his latest allocation, with his comments (updateAcceptTechnician)
CREATE PROCEDURE spr_Technician_Reject
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @loc_code varchar(20),
    @user_code varchar(20),
    @Department varchar(50),
    @IMETCode varchar(20) = '',
    @techaccept char(1),
    @techniciancomments varchar(500)
AS
    UPDATE tbl_ser_order SET wksp_rmk = @techniciancomments, status = @Status_New, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT = 0
        RETURN
    UPDATE tbl_ser_order_alloc SET tech_accept = 'R'
    WHERE ord_no = @ord_no AND alloc_count = (SELECT MAX(alloc_count) FROM tbl_ser_order_alloc WHERE ord_no = @ord_no)
    IF @Status_New <> @Status
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, ISNULL(MAX(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- The technician turns down his latest allocation, with his comments (RecupdateAcceptTechnician)
CREATE PROCEDURE spr_Rec_Technician_Reject
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @loc_code varchar(20),
    @user_code varchar(20),
    @Department varchar(50),
    @IMETCode varchar(20) = '',
    @techaccept char(1),
    @techniciancomments varchar(500)
AS
    EXEC spr_Technician_Reject @ord_no, @Status, @Status_New, @loc_code, @user_code, @Department, @IMETCode,
        @techaccept, @techniciancomments
GO

-- The customer's answer to an estimate taken by the call centre, without a status move
-- (UpdateSOEstimateData_CallCenter with a delivery place only)
CREATE PROCEDURE spr_Update_SO_Estimate_CallCenter2
    @ord_no varchar(30),
    @callcenter_rmk varchar(500),
    @custm_approved char(1),
    @delivery_From varchar(20),
    @loc_code varchar(20),
    @user_code varchar(20)
AS
    UPDATE tbl_ser_ord_estimate_hdr
    SET callcenter_rmk = @callcenter_rmk, custm_approved = @custm_approved, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no
    IF @@ROWCOUNT = 0
        RETURN
    IF @delivery_From <> ''
        UPDATE tbl_ser_order SET loc_code_deliv = @delivery_From, upd_by = @user_code, upd_dt = getdate()
        WHERE ord_no = @ord_no
GO

-- A part the quality check found missing from the repair is asked for as a general spare
-- (InsertNotAvailableParts_Quality): one open request of one piece for the order's workshop.
CREATE PROCEDURE spr_InsertNotAvailableParts
    @ord_no varchar(30),
    @stk_code varchar(35)
AS
    INSERT INTO tbl_ser_general_spare_request (issue_code, asked_status, user_code, asked_to_loc_code,
        asked_from_loc_code, asked_ord_no, asked_date, asked_qty, asked_stk_code)
    SELECT ISNULL((SELECT MAX(issue_code) FROM tbl_ser_general_spare_request), 0) + 1, 'N', o.tech_code, '',
        o.wksp_code, o.ord_no, getdate(), 1, @stk_code
    FROM tbl_ser_order o WHERE o.ord_no = @ord_no
GO

-- The quantity of a part on hand over all locations (CheckSpareStockAvailability_Quality)
CREATE PROCEDURE spr_checkStkCode
    @stk_code0 varchar(35)
AS
    SET NOCOUNT ON
    SELECT ISNULL(SUM(qty), 0) AS qty FROM tbl_gen_stock_on_hand WHERE stk_code = @stk_code0
GO

-- Orders of a workshop whose technician may still be changed: allocated and not yet accepted
-- (19) or turned down (5), with the technician's name (listDatatoReallocateTechnicianLogistics)
CREATE PROCEDURE spr_List_Reallocate_Technician_Logistic
    @loc_code varchar(20)
AS
    SET NOCOUNT ON
    SELECT so.ord_no, so.trn_dt, so.mobile_slno, so.stk_code, so.model_code, so.rpt_problem, so.atchmt,
           so.deliv_date, so.status, so.tech_code, usr.user_name
    FROM tbl_ser_order so LEFT OUTER JOIN tbl_mst_user usr ON usr.user_code = so.tech_code
    WHERE so.wksp_code = @loc_code AND so.status IN (5, 19)
    ORDER BY so.trn_dt
GO

-- Sets or clears the waiting flag of an order (setWaiting)
CREATE PROCEDURE spr_ser_ord_set_waiting
    @ord_no varchar(30),
    @wait_status char(1)
AS
    IF EXISTS (SELECT ord_no FROM tbl_ser_order_waiting WHERE ord_no = @ord_no)
        UPDATE tbl_ser_order_waiting SET wait_status = @wait_status WHERE ord_no = @ord_no
    ELSE
        INSERT INTO tbl_ser_order_waiting (ord_no, wait_status) VALUES (@ord_no, @wait_status)
GO

-- Gives the customer a sales accessory for the one on his order (adjust_ser_order_Acc): the order
-- of phone @sn now carries @sales_stk instead of @ser_stk, and one piece of each moves in the stock
-- of @loc_code. @result is 1 when done, 0 when no such order carries @ser_stk.
CREATE PROCEDURE spr_Addjust_ser_order_Acc
    @loc_code varchar(20),
    @sales_stk varchar(35),
    @ser_stk varchar(35),
    @sn varchar(30),
    @ser_order_num varchar(30),
    @result int OUTPUT
AS
    UPDATE tbl_ser_order SET stk_code = @sales_stk, upd_dt = getdate()
    WHERE ord_no = @ser_order_num AND mobile_slno = @sn AND stk_code = @ser_stk
    SET @result = @@ROWCOUNT
    IF @result = 0
        RETURN
    UPDATE tbl_gen_stock_on_hand SET qty = qty - 1, upd_dt = getdate() WHERE loc_code = @loc_code AND stk_code = @sales_stk
    UPDATE tbl_gen_stock_on_hand SET qty = qty + 1, upd_dt = getdate() WHERE loc_code = @loc_code AND stk_code = @ser_stk
GO

-- The charges of the orders booked from @fromDate to @toDate (whole days, mm/dd/yyyy), from their
-- estimates (OrdersCharges, OrdersCharges2008)
CREATE PROCEDURE spr_ser_orders_charges
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SET NOCOUNT ON
    SELECT so.ord_no, so.trn_dt, so.loc_code, so.wksp_code, so.model_code, so.billing_type, so.status,
           hdr.labour_charge, hdr.wksp_charge, hdr.total_spares_charge, hdr.maintenance_disc,
           ISNULL(hdr.labour_charge, 0) + ISNULL(hdr.wksp_charge, 0) + ISNULL(hdr.total_spares_charge, 0)
               - ISNULL(hdr.maintenance_disc, 0) AS total_charge
    FROM tbl_ser_order so INNER JOIN tbl_ser_ord_estimate_hdr hdr ON hdr.ord_no = so.ord_no
    WHERE so.trn_dt >= convert(datetime, @fromDate, 101)
      AND so.trn_dt < dateadd(day, 1, convert(datetime, @toDate, 101))
    ORDER BY so.trn_dt
GO

-- Call-centre follow-up of an order (clsSerCCHdrHandler.InsertData): the cross-selling header once
-- per order, and the customer's answer to one question.
CREATE PROCEDURE spr_Insert_tbl_ser_cc
    @ord_no varchar(30),
    @trn_dt datetime,
    @custm_code int,
    @cross_sel_access varchar(20),
    @cross_sel_model varchar(20),
    @cross_sel_atchmt varchar(20),
    @cross_sel_remarks varchar(500),
    @loc_code varchar(20),
    @user_code varchar(20),
    @quest_code varchar(20),
    @quest_feedback varchar(20)
AS
    IF NOT EXISTS (SELECT ord_no FROM tbl_ser_cc_hdr WHERE ord_no = @ord_no)
        INSERT INTO tbl_ser_cc_hdr (ord_no, trn_dt, custm_code, cross_sel_access, cross_sel_model, cross_sel_atchmt,
            cross_sel_remarks, loc_code, user_code, created_by, upd_by)
        VALUES (@ord_no, @trn_dt, @custm_code, @cross_sel_access, @cross_sel_model, @cross_sel_atchmt,
            @cross_sel_remarks, @loc_code, @user_code, @user_code, @user_code)
    INSERT INTO tbl_ser_cc_det (ord_no, trn_dt, quest_code, quest_feedback, loc_code)
    VALUES (@ord_no, @trn_dt, @quest_code, @quest_feedback, @loc_code)
GO

-- A repair done and delivered at once (clsCSOHandler.InsertData): a new customer, the order
-- (numbered at @shwLocCode, closed at status 15), the phone's warranty row, the estimate with its
-- one line, the service invoice and the order's status row. A phone that still has an open order
-- (status other than 15 and 18) is refused: @error says why and nothing is written.
CREATE PROCEDURE spr_Insert_tbl_ser_order_closed
    @custm_name varchar(100), @custm_phone varchar(100), @mobile_slno varchar(30), @model_code varchar(20),
    @fcc_set varchar(10), @void_wty char(1), @line_no int, @strSymptomCode varchar(20), @strFaultcode varchar(20),
    @strPartcode varchar(35), @strKey_repair varchar(10), @strQty int, @spares_charge decimal(18,3), @CCT varchar(30),
    @repair_module varchar(30), @chargeable char(1), @show_in_bill char(1), @sw_ver_old varchar(100),
    @sw_ver_new varchar(100), @ser_code varchar(20), @ser_level varchar(10), @loc_code varchar(20),
    @wksp_code varchar(20), @shwLocCode varchar(20), @create_date datetime, @created_by varchar(20),
    @deliv_date datetime, @user_code varchar(20), @tech_code varchar(20), @strordno varchar(10) OUTPUT,
    @strinvno varchar(10) OUTPUT, @error varchar(100) OUTPUT, @work_order_id varchar(30), @labor_cost int,
    @spares_total_cost int, @mobile_psn varchar(9), @billing_type char(1), @rpt_problem varchar(500),
    @qulaity_app_sts char(1), @tech_rmks varchar(500), @mobile_vfy varchar(9)
AS
    DECLARE @custm_code int
    SELECT @error = '', @strordno = '', @strinvno = ''
    IF EXISTS (SELECT ord_no FROM tbl_ser_order WHERE mobile_slno = @mobile_slno AND status NOT IN (15, 18))
    BEGIN
        SET @error = 'The phone has an open service order'
        RETURN
    END
    SELECT @custm_code = ISNULL(MAX(custm_code), 0) + 1 FROM tbl_mst_customer
    INSERT INTO tbl_mst_customer (custm_code, custm_name, phone1, created_by, upd_by)
    VALUES (@custm_code, @custm_name, @custm_phone, @created_by, @created_by)
    EXEC spr_Generate_Service_Order_Number @shwLocCode, @strordno OUTPUT
    INSERT INTO tbl_ser_order (ord_no, trn_dt, custm_code, billing_type, stk_code, mobile_slno, model_code, rpt_problem,
        loc_code_deliv, wksp_code, fwd_drv, ret_drv, qlty_approved_status, tech_code, status, loc_code, user_code,
        deliv_date, mobile_vfy, created_by, upd_by)
    VALUES (@strordno, @create_date, @custm_code, @billing_type, @strPartcode, @mobile_slno, @model_code, @rpt_problem,
        @shwLocCode, @wksp_code, '', '', @qulaity_app_sts, @tech_code, 15, @loc_code, @user_code,
        @deliv_date, @mobile_vfy, @created_by, @created_by)
    IF EXISTS (SELECT mobile_slno FROM tbl_gen_warranty WHERE mobile_slno = @mobile_slno)
        UPDATE tbl_gen_warranty SET fcc_set = @fcc_set, void_wty = @void_wty, mobile_psn = @mobile_psn,
            mobile_vfy = @mobile_vfy, last_ser_ord_no = @strordno, upd_by = @user_code, upd_dt = getdate()
        WHERE mobile_slno = @mobile_slno
    ELSE
        INSERT INTO tbl_gen_warranty (mobile_slno, model_code, loc_code, fcc_set, void_wty, mobile_psn, mobile_vfy,
            last_ser_ord_no, upd_by)
        VALUES (@mobile_slno, @model_code, @loc_code, @fcc_set, @void_wty, @mobile_psn, @mobile_vfy, @strordno, @user_code)
    INSERT INTO tbl_ser_ord_estimate_hdr (ord_no, sw_ver_old, sw_ver_new, ser_code, ser_level, labour_charge,
        total_spares_charge, custm_approved, tech_rmk, loc_code, user_code, created_by, upd_by)
    VALUES (@strordno, @sw_ver_old, @sw_ver_new, @ser_code, @ser_level, @labor_cost,
        @spares_total_cost, 'Y', @tech_rmks, @loc_code, @user_code, @created_by, @created_by)
    INSERT INTO tbl_ser_ord_estimate_det (ord_no, line_no, sympt_code, fault_code, part_code, key_repair, qty_estimate,
        qty_received, spares_charge, CCT, repair_module, chargeable, show_in_bill, billing_type, model_code, loc_code,
        created_by, upd_by)
    VALUES (@strordno, @line_no, @strSymptomCode, @strFaultcode, @strPartcode, @strKey_repair, @strQty,
        @strQty, @spares_charge, @CCT, @repair_module, @chargeable, @show_in_bill, @billing_type, @model_code, @loc_code,
        @created_by, @created_by)
    SELECT @strinvno = convert(varchar(10), isnull(max(convert(int, inv_no)), 0) + 1) FROM tbl_ser_invoice_hdr WHERE isnumeric(inv_no) = 1
    INSERT INTO tbl_ser_invoice_hdr (inv_no, loc_code, ord_no, trn_dt, labour_charge, spare_charge_total, model_code,
        mobile_slno, custm_code, custm_name, phone1, grand_total, user_code, created_by, upd_by)
    VALUES (@strinvno, @loc_code, @strordno, @create_date, @labor_cost, @spares_total_cost, @model_code,
        @mobile_slno, @custm_code, @custm_name, @custm_phone, @labor_cost + @spares_total_cost, @user_code, @created_by, @created_by)
    INSERT INTO tbl_ser_invoice_det (inv_no, line_no, stk_code, qty, price, chargeable, show_in_bill)
    VALUES (@strinvno, 1, @strPartcode, @strQty, @spares_charge, @chargeable, @show_in_bill)
    INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, logout_dt, user_code, department, loc_code)
    VALUES (@strordno, 1, 15, getdate(), getdate(), @user_code, 'Showroom', @loc_code)
GO

-- Swap phones (clsSwapTransationHandler). tbl_ser_swap_rec is the pool of phones a workshop can
-- give a customer instead of his own; tbl_ser_swap_isu records each swap on an order, with the
-- phone the order carries from then on (ser_mobile_slno) and the one it gave up (swap_mobile_slno).

-- Pool phones of a model and repair status at a location, or at every location of type @locType
-- when @loc_code is empty (list_swap_wks)
CREATE PROCEDURE list_swap_wks
    @sts varchar(20),
    @model_code varchar(20),
    @loc_code varchar(20),
    @locType char(1)
AS
    SET NOCOUNT ON
    SELECT r.mobile_slno, r.model_code, r.stk_code, r.box_no, r.repair_status_type, r.loc_code, l.loc_name
    FROM tbl_ser_swap_rec r INNER JOIN tbl_mst_location l ON l.loc_code = r.loc_code
    WHERE r.repair_status_type = @sts AND r.model_code = @model_code
      AND (r.loc_code = @loc_code OR (@loc_code = '' AND l.loc_type = @locType))
    ORDER BY r.mobile_slno
GO

-- Orders of a workshop at status @sts for a model, with swap status @withs (list_swap_wks_order)
CREATE PROCEDURE list_swap_wks_order
    @sts int,
    @model_code varchar(20),
    @loc_code varchar(20),
    @withs char(1)
AS
    SET NOCOUNT ON
    SELECT ord_no, trn_dt, mobile_slno, model_code, stk_code, swap_status, status
    FROM tbl_ser_order
    WHERE wksp_code = @loc_code AND status = @sts AND model_code = @model_code AND ISNULL(swap_status, 'N') = @withs
    ORDER BY trn_dt
GO

-- Pool phones of a workshop; an empty filter takes all. @strBoxStatus 'Y' takes phones with a box
-- number, 'N' those without (GetSwapPhoneList)
CREATE PROCEDURE spr_Get_swap_phone_list
    @strWorkshop varchar(20),
    @strModelCode varchar(20),
    @strStatus varchar(20),
    @strBoxStatus varchar(1),
    @strMobileSlno varchar(30)
AS
    SET NOCOUNT ON
    SELECT mobile_slno, model_code, stk_code, box_no, repair_status_type, loc_code, upd_by, upd_dt
    FROM tbl_ser_swap_rec
    WHERE loc_code = @strWorkshop
      AND (@strModelCode = '' OR model_code = @strModelCode)
      AND (@strStatus = '' OR repair_status_type = @strStatus)
      AND (@strBoxStatus = '' OR (@strBoxStatus = 'Y' AND ISNULL(box_no, '') <> '') OR (@strBoxStatus = 'N' AND ISNULL(box_no, '') = ''))
      AND (@strMobileSlno = '' OR mobile_slno = @strMobileSlno)
    ORDER BY mobile_slno
GO

-- The same list with each phone's warranty (GetSwapPhoneListGenWty)
CREATE PROCEDURE spr_Get_swap_phone_list_gen_wty
    @strWorkshop varchar(20),
    @strModelCode varchar(20),
    @strStatus varchar(20),
    @strBoxStatus varchar(1),
    @strMobileSlno varchar(30)
AS
    SET NOCOUNT ON
    SELECT r.mobile_slno, r.model_code, r.stk_code, r.box_no, r.repair_status_type, r.loc_code, r.upd_by, r.upd_dt,
           w.fcc_set, w.void_wty, w.wty_start_dt, w.wty_end_dt
    FROM tbl_ser_swap_rec r LEFT OUTER JOIN tbl_gen_warranty w ON w.mobile_slno = r.mobile_slno
    WHERE r.loc_code = @strWorkshop
      AND (@strModelCode = '' OR r.model_code = @strModelCode)
      AND (@strStatus = '' OR r.repair_status_type = @strStatus)
      AND (@strBoxStatus = '' OR (@strBoxStatus = 'Y' AND ISNULL(r.box_no, '') <> '') OR (@strBoxStatus = 'N' AND ISNULL(r.box_no, '') = ''))
      AND (@strMobileSlno = '' OR r.mobile_slno = @strMobileSlno)
    ORDER BY r.mobile_slno
GO

-- Box number and repair status of a pool phone (UpdateSwapRecord, __UpdateSwapRecord): returns 0
-- when done, 1 when the phone is not in the pool (of @strWorkshop, when given)
CREATE PROCEDURE spr_Update_swap_record
    @strWorkshop varchar(20) = NULL,
    @strMobileSlno varchar(30),
    @strBoxNo varchar(20),
    @strRepairStatus varchar(20),
    @strUserCode varchar(20)
AS
    UPDATE tbl_ser_swap_rec
    SET box_no = @strBoxNo, repair_status_type = @strRepairStatus, upd_by = @strUserCode, upd_dt = getdate()
    WHERE mobile_slno = @strMobileSlno AND (@strWorkshop IS NULL OR loc_code = @strWorkshop)
    IF @@ROWCOUNT = 0
        RETURN 1
    RETURN 0
GO

-- An order's phone and its latest swap, with the phone that swap gave (GetServiceOrderDataForSwap);
-- swap status 'N' and empty swap fields when it has none, all empty when the order is unknown
CREATE PROCEDURE spr_Get_ser_ord_dataforswap
    @strSerOrderNo varchar(30),
    @strSerMobileSlno varchar(20) OUTPUT,
    @strSerModelCode varchar(10) OUTPUT,
    @strSerStockCode varchar(35) OUTPUT,
    @strSerOrdStatus varchar(10) OUTPUT,
    @strSwapStatus char(1) OUTPUT,
    @strSwappedMobileSlno varchar(20) OUTPUT,
    @strSwappedModelCode varchar(10) OUTPUT,
    @strSwappedDt varchar(10) OUTPUT,
    @strSwappedRemarks varchar(250) OUTPUT
AS
    SELECT @strSerMobileSlno = '', @strSerModelCode = '', @strSerStockCode = '', @strSerOrdStatus = '',
        @strSwapStatus = 'N', @strSwappedMobileSlno = '', @strSwappedModelCode = '', @strSwappedDt = '',
        @strSwappedRemarks = ''
    SELECT @strSerMobileSlno = mobile_slno, @strSerModelCode = model_code, @strSerStockCode = stk_code,
        @strSerOrdStatus = convert(varchar(10), status), @strSwapStatus = ISNULL(swap_status, 'N')
    FROM tbl_ser_order WHERE ord_no = @strSerOrderNo
    SELECT TOP 1 @strSwappedMobileSlno = i.ser_mobile_slno, @strSwappedModelCode = o.model_code,
        @strSwappedDt = convert(varchar(10), i.swap_dt, 101), @strSwappedRemarks = ISNULL(i.remarks, '')
    FROM tbl_ser_swap_isu i INNER JOIN tbl_ser_order o ON o.ord_no = i.ord_no
    WHERE i.ord_no = @strSerOrderNo
    ORDER BY i.swap_dt DESC
GO

-- A pool phone's model, box number, repair status and location (GetSwapRecPhoneDetail); empty when unknown
CREATE PROCEDURE spr_Get_ser_swaprec_phonedetail
    @strMobileSlno varchar(30),
    @strModelCode varchar(10) OUTPUT,
    @strBoxNo varchar(20) OUTPUT,
    @strReairedStatus varchar(20) OUTPUT,
    @strLocCode varchar(20) OUTPUT
AS
    SELECT @strModelCode = '', @strBoxNo = '', @strReairedStatus = '', @strLocCode = ''
    SELECT @strModelCode = model_code, @strBoxNo = ISNULL(box_no, ''), @strReairedStatus = repair_status_type,
        @strLocCode = loc_code
    FROM tbl_ser_swap_rec WHERE mobile_slno = @strMobileSlno
GO

-- Swaps the phone of an order for pool phone @swapMobileNo (SwappingMobiles): the swap is recorded
-- (the order's phone from then on is the pool phone), the order is marked swapped, and the phone
-- the customer held (his own, or the one an earlier swap gave him) takes the pool phone's place at
-- @strLocation with repair status @serRepaireStatus. Returns 0 when done, 1 when the order is
-- unknown or the phone not in the pool.
CREATE PROCEDURE spr_ser_swapping_mobile
    @strSerOrderNo varchar(30),
    @serRepaireStatus varchar(20),
    @swapMobileNo varchar(30),
    @strRemarks varchar(500),
    @strLocation varchar(20),
    @strUserCode varchar(20)
AS
    DECLARE @old varchar(30), @model varchar(20), @stk varchar(35)
    SELECT @old = mobile_slno, @model = model_code, @stk = stk_code FROM tbl_ser_order WHERE ord_no = @strSerOrderNo
    IF @old IS NULL OR NOT EXISTS (SELECT mobile_slno FROM tbl_ser_swap_rec WHERE mobile_slno = @swapMobileNo)
        RETURN 1
    SELECT TOP 1 @old = ser_mobile_slno FROM tbl_ser_swap_isu WHERE ord_no = @strSerOrderNo ORDER BY swap_dt DESC
    INSERT INTO tbl_ser_swap_isu (swap_mobile_slno, ord_no, ser_mobile_slno, swap_dt, swap_reason, remarks, loc_code, user_code)
    VALUES (@old, @strSerOrderNo, @swapMobileNo, getdate(), '', @strRemarks, @strLocation, @strUserCode)
    UPDATE tbl_ser_order SET swap_status = 'Y', upd_by = @strUserCode, upd_dt = getdate() WHERE ord_no = @strSerOrderNo
    DELETE FROM tbl_ser_swap_rec WHERE mobile_slno = @swapMobileNo
    INSERT INTO tbl_ser_swap_rec (mobile_slno, loc_code, model_code, stk_code, repair_status_type, upd_by)
    VALUES (@old, @strLocation, @model, @stk, @serRepaireStatus, @strUserCode)
    RETURN 0
GO

-- The same swap with its reason; with @PartAllowChange 'Y' the order takes the pool phone's model
-- and product (SwappingMobilesReason)
CREATE PROCEDURE spr_ser_swapping_mobile_reason
    @strSerOrderNo varchar(30),
    @serRepaireStatus varchar(20),
    @swapMobileNo varchar(30),
    @strRemarks varchar(500),
    @strLocation varchar(20),
    @strUserCode varchar(20),
    @swapReason varchar(500),
    @PartAllowChange char(1)
AS
    DECLARE @old varchar(30), @model varchar(20), @stk varchar(35)
    SELECT @old = mobile_slno, @model = model_code, @stk = stk_code FROM tbl_ser_order WHERE ord_no = @strSerOrderNo
    IF @old IS NULL OR NOT EXISTS (SELECT mobile_slno FROM tbl_ser_swap_rec WHERE mobile_slno = @swapMobileNo)
        RETURN 1
    SELECT TOP 1 @old = ser_mobile_slno FROM tbl_ser_swap_isu WHERE ord_no = @strSerOrderNo ORDER BY swap_dt DESC
    INSERT INTO tbl_ser_swap_isu (swap_mobile_slno, ord_no, ser_mobile_slno, swap_dt, swap_reason, remarks, loc_code, user_code)
    VALUES (@old, @strSerOrderNo, @swapMobileNo, getdate(), @swapReason, @strRemarks, @strLocation, @strUserCode)
    UPDATE tbl_ser_order SET swap_status = 'Y', upd_by = @strUserCode, upd_dt = getdate() WHERE ord_no = @strSerOrderNo
    IF @PartAllowChange = 'Y'
        UPDATE tbl_ser_order SET model_code = r.model_code, stk_code = r.stk_code
        FROM tbl_ser_order, tbl_ser_swap_rec r
        WHERE tbl_ser_order.ord_no = @strSerOrderNo AND r.mobile_slno = @swapMobileNo
    DELETE FROM tbl_ser_swap_rec WHERE mobile_slno = @swapMobileNo
    INSERT INTO tbl_ser_swap_rec (mobile_slno, loc_code, model_code, stk_code, repair_status_type, upd_by)
    VALUES (@old, @strLocation, @model, @stk, @serRepaireStatus, @strUserCode)
    RETURN 0
GO
