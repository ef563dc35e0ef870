-- Warranty and serial-number register (clsgenWarrantyHandler, clsWarrantyMasterHandler).

-- A new serial in the register (clsgenWarrantyHandler.InsertData)
CREATE PROCEDURE spr_Insert_tbl_gen_warranty
    @mobile_slno varchar(30),
    @loc_code varchar(20),
    @stk_code varchar(35),
    @model_code varchar(20),
    @mobile_type varchar(2),
    @fcc_set varchar(10),
    @void_wty char(1),
    @wty_start_dt datetime,
    @wty_end_dt datetime,
    @last_sal_inv_no varchar(30),
    @last_ser_inv_no varchar(30),
    @last_ser_ord_no varchar(30),
    @upd_by varchar(20),
    @upd_dt datetime
AS
    INSERT INTO tbl_gen_warranty (mobile_slno, loc_code, stk_code, model_code, mobile_type, fcc_set, void_wty,
        wty_start_dt, wty_end_dt, last_sal_inv_no, last_ser_inv_no, last_ser_ord_no, upd_by, upd_dt)
    VALUES (@mobile_slno, @loc_code, @stk_code, @model_code, @mobile_type, @fcc_set, @void_wty,
        @wty_start_dt, @wty_end_dt, @last_sal_inv_no, @last_ser_inv_no, @last_ser_ord_no, @upd_by, @upd_dt)
GO

-- Changes a serial's fourteen fields; the row as it was goes to tbl_gen_warranty_history first,
-- which LoadHistoryData reads (clsgenWarrantyHandler.UpdateData)
CREATE PROCEDURE spr_Update_tbl_gen_warranty
    @mobile_slno varchar(30),
    @loc_code varchar(20),
    @stk_code varchar(35),
    @model_code varchar(20),
    @mobile_type varchar(2),
    @fcc_set varchar(10),
    @void_wty char(1),
    @wty_start_dt datetime,
    @wty_end_dt datetime,
    @last_sal_inv_no varchar(30),
    @last_ser_inv_no varchar(30),
    @last_ser_ord_no varchar(30),
    @upd_by varchar(20),
    @upd_dt datetime
AS
    INSERT INTO tbl_gen_warranty_history (mobile_slno, loc_code, stk_code, model_code, mobile_type, fcc_set, void_wty,
        wty_start_dt, wty_end_dt, last_sal_inv_no, last_ser_inv_no, last_ser_ord_no, upd_by, upd_dt,
        wty_nol_start_dt, wty_nol_end_dt, pop, customs_info, history_dt)
    SELECT mobile_slno, loc_code, stk_code, model_code, mobile_type, fcc_set, void_wty,
        wty_start_dt, wty_end_dt, last_sal_inv_no, last_ser_inv_no, last_ser_ord_no, upd_by, upd_dt,
        wty_nol_start_dt, wty_nol_end_dt, pop, customs_info, getdate()
    FROM tbl_gen_warranty WHERE mobile_slno = @mobile_slno

    UPDATE tbl_gen_warranty
    SET loc_code = @loc_code, stk_code = @stk_code, model_code = @model_code, mobile_type = @mobile_type,
        fcc_set = @fcc_set, void_wty = @void_wty, wty_start_dt = @wty_start_dt, wty_end_dt = @wty_end_dt,
        last_sal_inv_no = @last_sal_inv_no, last_ser_inv_no = @last_ser_inv_no, last_ser_ord_no = @last_ser_ord_no,
        upd_by = @upd_by, upd_dt = @upd_dt
    WHERE mobile_slno = @mobile_slno
GO

-- Only the NOL warranty dates (clsgenWarrantyHandler.UpdateDataNOL)
CREATE PROCEDURE spr_Update_tbl_gen_warranty_NOL
    @mobile_slno varchar(30),
    @wty_nol_start_dt datetime,
    @wty_nol_end_dt datetime
AS
    UPDATE tbl_gen_warranty
    SET wty_nol_start_dt = @wty_nol_start_dt, wty_nol_end_dt = @wty_nol_end_dt
    WHERE mobile_slno = @mobile_slno
GO

-- Removes a serial; its last state is kept in tbl_gen_warranty_history (clsgenWarrantyHandler.DeleteData)
CREATE PROCEDURE spr_Delete_tbl_gen_warranty
    @mobile_slno varchar(30)
AS
    INSERT INTO tbl_gen_warranty_history (mobile_slno, loc_code, stk_code, model_code, mobile_type, fcc_set, void_wty,
        wty_start_dt, wty_end_dt, last_sal_inv_no, last_ser_inv_no, last_ser_ord_no, upd_by, upd_dt,
        wty_nol_start_dt, wty_nol_end_dt, pop, customs_info, history_dt)
    SELECT mobile_slno, loc_code, stk_code, model_code, mobile_type, fcc_set, void_wty,
        wty_start_dt, wty_end_dt, last_sal_inv_no, last_ser_inv_no, last_ser_ord_no, upd_by, upd_dt,
        wty_nol_start_dt, wty_nol_end_dt, pop, customs_info, getdate()
    FROM tbl_gen_warranty WHERE mobile_slno = @mobile_slno

    DELETE FROM tbl_gen_warranty WHERE mobile_slno = @mobile_slno
GO

-- The handset's PSN (clsgenWarrantyHandler.GetMobilePSN)
CREATE PROCEDURE spr_Get_PSN
    @mobile_slno varchar(30),
    @mobile_PSN varchar(9) OUTPUT
AS
    SET NOCOUNT ON
    SELECT @mobile_PSN = mobile_psn FROM tbl_gen_warranty WHERE mobile_slno = @mobile_slno
GO

-- Writes the handset's PSN (clsgenWarrantyHandler.UpdateMobilePSN)
CREATE PROCEDURE spr_Update_PSN
    @mobile_slno varchar(30),
    @mobile_PSN varchar(9),
    @user_code varchar(20)
AS
    UPDATE tbl_gen_warranty
    SET mobile_psn = @mobile_PSN, upd_by = @user_code, upd_dt = getdate()
    WHERE mobile_slno = @mobile_slno
GO

-- Writes the handset's PSN from the reception screen (clsgenWarrantyHandler.RecUpdateMobilePSN)
CREATE PROCEDURE spr_Rec_Update_PSN
    @mobile_slno varchar(30),
    @mobile_PSN varchar(9),
    @user_code varchar(20)
AS
    UPDATE tbl_gen_warranty
    SET mobile_psn = @mobile_PSN, upd_by = @user_code, upd_dt = getdate()
    WHERE mobile_slno = @mobile_slno
GO

-- The verification code of the handset of a service order (clsgenWarrantyHandler.GetMobileVerification)
CREATE PROCEDURE spr_Get_Verification
    @ord_no varchar(10),
    @mobile_verifiy varchar(9) OUTPUT
AS
    SET NOCOUNT ON
    SELECT @mobile_verifiy = mobile_vfy FROM tbl_ser_order WHERE ord_no = @ord_no
GO

-- Writes the verification code of a service order (clsgenWarrantyHandler.UpdateMobileVerification)
CREATE PROCEDURE spr_Update_Verification
    @ord_no varchar(10),
    @user_code varchar(20),
    @mobile_vfy varchar(10)
AS
    UPDATE tbl_ser_order
    SET mobile_vfy = @mobile_vfy, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no
GO

-- Writes the verification code from the reception screen (clsgenWarrantyHandler.RecUpdateMobileVerification)
CREATE PROCEDURE spr_Rec_Update_Verification
    @ord_no varchar(10),
    @user_code varchar(20),
    @mobile_vfy varchar(10)
AS
    UPDATE tbl_ser_order
    SET mobile_vfy = @mobile_vfy, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no
GO

-- Sets the handset's remark; @rslt is 0 when the serial is in the register, 1 when it is not
-- (clsgenWarrantyHandler.setMobileRemark)
CREATE PROCEDURE spr_Get_Mobile_Remark
    @mobile_slno varchar(30),
    @remarks varchar(500),
    @rslt int OUTPUT
AS
    UPDATE tbl_gen_warranty SET remarks = @remarks WHERE mobile_slno = @mobile_slno
    IF @@ROWCOUNT = 0
        SET @rslt = 1
    ELSE
        SET @rslt = 0
GO

-- Remarks of one serial or of a comma-separated list of serials (clsgenWarrantyHandler.getMobileRemark)
CREATE PROCEDURE spr_Get_Mobile_Remark_by_sl
    @mobile_slno varchar(4000)
AS
    SELECT mobile_slno, remarks FROM tbl_gen_warranty
    WHERE ',' + @mobile_slno + ',' LIKE '%,' + mobile_slno + ',%'
    ORDER BY mobile_slno
GO

-- Warranty correction: @sqlsrt is the SET list the page builds (column = value, ...), applied to
-- the serial @strSrlNo (clsWarrantyMasterHandler.UpdateGenWarranty)
CREATE PROCEDURE spr_Update_tbl_gen_war_update
    @sqlsrt varchar(4000),
    @strSrlNo varchar(30)
AS
    DECLARE @sql nvarchar(4000)
    SET @sql = N'UPDATE tbl_gen_warranty SET ' + @sqlsrt + N' WHERE mobile_slno = @mobile_slno'
    EXEC sp_executesql @sql, N'@mobile_slno varchar(30)', @mobile_slno = @strSrlNo
GO

-- Logs a warranty correction: the text of the new values (clsWarrantyMasterHandler.InsertWarrantyLog)
CREATE PROCEDURE spr_Insert_tbl_gen_warranty_log
    @sqlsrt varchar(4000)
AS
    INSERT INTO tbl_gen_warranty_log (log_text, created_dt) VALUES (@sqlsrt, getdate())
GO

-- A serial's stock code changed: one unit of the old code's stock at the location moves to the new
-- code, keeping its mobile type. @flag1 is 1 when the new code already has stock there
-- (clsWarrantyMasterHandler.checkStkCodeInLocOrNot), else its row is created
-- (clsWarrantyMasterHandler.UpdateStockOnHand)
CREATE PROCEDURE spr_Update_stock_on_hand_by_warranty_update
    @stkCodeOld1 varchar(35),
    @stkCodeNew1 varchar(35),
    @locCode1 varchar(20),
    @flag1 int,
    @username varchar(20)
AS
    DECLARE @mobile_type varchar(2)
    SELECT @mobile_type = mobile_type FROM tbl_gen_stock_on_hand WHERE stk_code = @stkCodeOld1 AND loc_code = @locCode1

    UPDATE tbl_gen_stock_on_hand SET qty = qty - 1, upd_by = @username, upd_dt = getdate()
    WHERE stk_code = @stkCodeOld1 AND loc_code = @locCode1 AND mobile_type = @mobile_type

    IF @flag1 = 1
        UPDATE tbl_gen_stock_on_hand SET qty = qty + 1, upd_by = @username, upd_dt = getdate()
        WHERE stk_code = @stkCodeNew1 AND loc_code = @locCode1 AND mobile_type = @mobile_type
    ELSE
        INSERT INTO tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty, upd_by, upd_dt, created_by, created_dt)
        VALUES (@locCode1, @stkCodeNew1, @mobile_type, 1, @username, getdate(), @username, getdate())
GO

-- A serial's mobile type (and stock code) changed, e.g. a stolen handset: one unit moves from
-- (old code, old type) to (new code, new type) at the location. @flag is 1 when the new row
-- exists (clsWarrantyMasterHandler.checkStkOnHandRecords), else it is created
-- (clsWarrantyMasterHandler.UpdateStockOnHandForMobType)
CREATE PROCEDURE spr_Update_stock_on_hand_stolen_rec
    @stkCodeOld varchar(35),
    @stkCodeNew varchar(35),
    @mobTypeOld varchar(2),
    @mobTypeNew varchar(2),
    @locCode varchar(20),
    @flag int,
    @username varchar(20)
AS
    UPDATE tbl_gen_stock_on_hand SET qty = qty - 1, upd_by = @username, upd_dt = getdate()
    WHERE stk_code = @stkCodeOld AND loc_code = @locCode AND mobile_type = @mobTypeOld

    IF @flag = 1
        UPDATE tbl_gen_stock_on_hand SET qty = qty + 1, upd_by = @username, upd_dt = getdate()
        WHERE stk_code = @stkCodeNew AND loc_code = @locCode AND mobile_type = @mobTypeNew
    ELSE
        INSERT INTO tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty, upd_by, upd_dt, created_by, created_dt)
        VALUES (@locCode, @stkCodeNew, @mobTypeNew, 1, @username, getdate(), @username, getdate())
GO
