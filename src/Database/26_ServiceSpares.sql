-- Service spares, inquiries, invoices and purchase orders: spare requisitions and issues on a service
-- order (clsSerSparesReqIsuHandler), general spare requests between locations, the service inquiry
-- loaders, order history, symptom/fault and CCT searches, the promotion inquiry, the service invoice
-- (clsServiceInvoiceHandler) and service purchase orders with their receipts (clsPurchaseOrderHandler).

-- The stock transfer that moved a general spare request (clsSerSparesReqIsuHandler.AcceptSerGeneralSpareTransfer)
ALTER TABLE tbl_ser_general_spare_request ADD transfer_code varchar(30) NULL
GO

-- A technician asks the store for a part on an estimate line of an order. The lines asked for while
-- none of the order's requisition is issued yet make up one requisition: one req_no, one req_dt.
-- Returns the requisition number (clsSerSparesReqIsuHandler.InsertData).
CREATE PROCEDURE spr_Insert_tbl_ser_spares_req_isu
    @line_no int,
    @ord_no varchar(30),
    @stk_code varchar(35),
    @req_qty int,
    @req_by varchar(20),
    @tech_rmk varchar(500),
    @loc_code varchar(20),
    @req_no varchar(10) OUTPUT
AS
    DECLARE @req_dt datetime
    SET @req_no = NULL
    SELECT @req_no = max(req_no) FROM tbl_ser_spares_req_isu
    WHERE ord_no = @ord_no AND req_no NOT IN (SELECT req_no FROM tbl_ser_spares_req_isu WHERE ord_no = @ord_no AND issued_qty IS NOT NULL)
    IF @req_no IS NULL
    BEGIN
        SELECT @req_no = convert(varchar(10), isnull(max(convert(int, req_no)), 0) + 1) FROM tbl_ser_spares_req_isu WHERE isnumeric(req_no) = 1
        SET @req_dt = getdate()
    END
    ELSE
        SELECT @req_dt = max(req_dt) FROM tbl_ser_spares_req_isu WHERE req_no = @req_no
    INSERT INTO tbl_ser_spares_req_isu (req_no, line_no, ord_no, stk_code, req_qty, req_by, req_dt, tech_rmk, loc_code, created_by, upd_by)
    VALUES (@req_no, @line_no, @ord_no, @stk_code, @req_qty, @req_by, @req_dt, @tech_rmk, @loc_code, @req_by, @req_by)
GO

-- The same requisition line, recorded from the record page (clsSerSparesReqIsuHandler.RecInsertData)
CREATE PROCEDURE spr_Rec_Insert_tbl_ser_spares_req_isu
    @line_no int,
    @ord_no varchar(30),
    @stk_code varchar(35),
    @req_qty int,
    @req_by varchar(20),
    @tech_rmk varchar(500),
    @loc_code varchar(20),
    @req_no varchar(10) OUTPUT
AS
    EXEC spr_Insert_tbl_ser_spares_req_isu @line_no, @ord_no, @stk_code, @req_qty, @req_by, @tech_rmk, @loc_code, @req_no OUTPUT
GO

-- Whether the location holds @issued_qty of the part: @Error 'Y' and a message in @Result when it
-- does not (clsSerSparesReqIsuHandler.ValidateStock)
CREATE PROCEDURE spr_Validate_SpareIssue_Stock
    @stk_code varchar(35),
    @issued_qty int,
    @loc_code varchar(20),
    @Result varchar(5000) OUTPUT,
    @Error varchar(1) OUTPUT
AS
    SET NOCOUNT ON
    DECLARE @qty int
    SELECT @qty = isnull(sum(qty), 0) FROM tbl_gen_stock_on_hand WHERE stk_code = @stk_code AND loc_code = @loc_code
    IF @qty < @issued_qty
    BEGIN
        SET @Error = 'Y'
        SET @Result = 'Only ' + convert(varchar(10), @qty) + ' of ' + @stk_code + ' in stock at ' + @loc_code
    END
    ELSE
    BEGIN
        SET @Error = ''
        SET @Result = ''
    END
GO

-- Moves an order in status @Status to @Status_New: closes its open status row and opens one in
-- @Department (used by the two issue procedures above)
CREATE PROCEDURE spr_ser_spares_order_status
    @ord_no varchar(30),
    @Status int,
    @Status_New int,
    @Department varchar(50),
    @user_code varchar(20),
    @loc_code varchar(20)
AS
    UPDATE tbl_ser_order SET status = @Status_New, upd_by = @user_code, upd_dt = getdate()
    WHERE ord_no = @ord_no AND status = @Status
    IF @@ROWCOUNT > 0
    BEGIN
        UPDATE tbl_ser_order_status SET logout_dt = getdate() WHERE ord_no = @ord_no AND logout_dt IS NULL
        INSERT INTO tbl_ser_order_status (ord_no, event_seq_no, status, login_dt, user_code, department, loc_code)
        SELECT @ord_no, isnull(max(event_seq_no), 0) + 1, @Status_New, getdate(), @user_code, @Department, @loc_code
        FROM tbl_ser_order_status WHERE ord_no = @ord_no
    END
GO

-- The store issues a requisition line: the line takes the issued quantity, the stock of the location
-- goes down by it, and an order in status @Status moves to @Status_New in @Department
-- (clsSerSparesReqIsuHandler.UpdateData; the caller counts the rows).
CREATE PROCEDURE spr_Update_tbl_ser_spares_req_isu
    @line_no int,
    @req_no varchar(30),
    @ord_no varchar(30),
    @stk_code varchar(35),
    @issued_qty int,
    @issued_by varchar(20),
    @str_rmk varchar(500),
    @Status int,
    @Status_New int,
    @Department varchar(50),
    @loc_code varchar(20)
AS
    UPDATE tbl_ser_spares_req_isu
    SET issued_qty = @issued_qty, issued_by = @issued_by, issued_dt = getdate(), str_rmk = @str_rmk,
        loc_code = @loc_code, upd_by = @issued_by, upd_dt = getdate()
    WHERE line_no = @line_no AND req_no = @req_no AND ord_no = @ord_no
    IF @@ROWCOUNT > 0
    BEGIN
        UPDATE tbl_gen_stock_on_hand SET qty = qty - @issued_qty, upd_by = @issued_by, upd_dt = getdate()
        WHERE stk_code = @stk_code AND loc_code = @loc_code AND mobile_type = 'SL'
        EXEC spr_ser_spares_order_status @ord_no, @Status, @Status_New, @Department, @issued_by, @loc_code
    END
GO

-- The same issue from the second store page (clsSerSparesReqIsuHandler.UpdateData2)
CREATE PROCEDURE spr_Update_tbl_ser_spares_req_isu_2
    @line_no int,
    @req_no varchar(30),
    @ord_no varchar(30),
    @stk_code varchar(35),
    @issued_qty int,
    @issued_by varchar(20),
    @str_rmk varchar(500),
    @Status int,
    @Status_New int,
    @Department varchar(50),
    @loc_code varchar(20)
AS
    EXEC spr_Update_tbl_ser_spares_req_isu @line_no, @req_no, @ord_no, @stk_code, @issued_qty, @issued_by,
        @str_rmk, @Status, @Status_New, @Department, @loc_code
GO

-- The technician's remark on a requisition line (clsSerSparesReqIsuHandler.UpdateRemarks)
CREATE PROCEDURE spr_Update_req_isu_rmk
    @line_no int,
    @req_no varchar(30),
    @ord_no varchar(30),
    @tech_rmk varchar(500)
AS
    UPDATE tbl_ser_spares_req_isu SET tech_rmk = @tech_rmk, upd_dt = getdate()
    WHERE line_no = @line_no AND req_no = @req_no AND ord_no = @ord_no
GO

-- A request for a part from another location, numbered in turn; @update_date stamps the order
-- (clsSerSparesReqIsuHandler.InsertSerGeneralSpareRequest)
CREATE PROCEDURE spr_insert_ser_general_spare_request
    @user_code varchar(20),
    @asked_to_loc_code varchar(20),
    @asked_from_loc_code varchar(20),
    @asked_stk_code varchar(35),
    @asked_qty varchar(10),
    @asked_ord_no varchar(30),
    @asked_status varchar(10),
    @asked_date datetime,
    @update_date datetime
AS
    INSERT INTO tbl_ser_general_spare_request (issue_code, asked_status, user_code, asked_to_loc_code, asked_from_loc_code,
                                               asked_ord_no, asked_date, asked_qty, asked_stk_code)
    SELECT isnull(max(issue_code), 0) + 1, @asked_status, @user_code, @asked_to_loc_code, @asked_from_loc_code,
           @asked_ord_no, @asked_date, convert(int, @asked_qty), @asked_stk_code
    FROM tbl_ser_general_spare_request
    UPDATE tbl_ser_order SET upd_dt = @update_date, upd_by = @user_code WHERE ord_no = @asked_ord_no
GO

-- The source location accepts an open request (clsSerSparesReqIsuHandler.AcceptSerGeneralSpareRequest)
CREATE PROCEDURE spr_accept_ser_general_spare_request
    @issue_code int
AS
    UPDATE tbl_ser_general_spare_request SET asked_status = 'Accepted' WHERE issue_code = @issue_code AND asked_status = 'Open'
GO

-- The source location rejects an open request (clsSerSparesReqIsuHandler.RejectSerGeneralSpareRequest)
CREATE PROCEDURE spr_reject_ser_general_spare_request
    @issue_code int
AS
    UPDATE tbl_ser_general_spare_request SET asked_status = 'Rejected' WHERE issue_code = @issue_code AND asked_status = 'Open'
GO

-- An accepted request leaves by the stock transfer @transfer_code (clsSerSparesReqIsuHandler.AcceptSerGeneralSpareTransfer)
CREATE PROCEDURE spr_transfer_ser_general_spare_request
    @issue_code int,
    @transfer_code varchar(30)
AS
    UPDATE tbl_ser_general_spare_request SET asked_status = 'Transfered', transfer_code = @transfer_code
    WHERE issue_code = @issue_code AND asked_status = 'Accepted'
GO

-- The part reaches the asking location: the request is delivered and the order goes back to the
-- technician, status 4 (clsSerSparesReqIsuHandler.DeliverSerGeneralSpareTransfer)
CREATE PROCEDURE spr_deliver_ser_general_spare_request
    @issue_code int,
    @ord_no varchar(30)
AS
    UPDATE tbl_ser_general_spare_request SET asked_status = 'Delivered' WHERE issue_code = @issue_code
    UPDATE tbl_ser_order SET status = 4 WHERE ord_no = @ord_no
GO

-- Service orders received from @valid_from_dt to @valid_to_dt (whole days) that meet the caller's
-- condition @sqlsrt (" and ..." on the columns listed, or empty); @option 'O' keeps the open orders,
-- 'C' the closed ones (15 Closed, 18 Closed Forcibly), anything else all (clsSerInquiryLoadHandler.ListData)
CREATE PROCEDURE spr_ser_inquiry_load
    @valid_from_dt datetime,
    @valid_to_dt datetime,
    @sqlsrt varchar(4000),
    @option varchar(10)
AS
    SET NOCOUNT ON
    DECLARE @sql varchar(8000)
    SET @sql = 'SELECT * FROM (SELECT SO.ord_no, SO.trn_dt, SO.status, SO.custm_code, CUS.custm_name, SO.mobile_slno, SO.model_code,'
        + ' SO.stk_code, SO.stk_desc, SO.wksp_code, SO.loc_code, LOC.loc_name, SO.billing_type, SO.tech_code, SO.rpt_problem'
        + ' FROM tbl_ser_order SO LEFT OUTER JOIN tbl_mst_customer CUS ON (CUS.custm_code = SO.custm_code)'
        + ' LEFT OUTER JOIN tbl_mst_location LOC ON (LOC.loc_code = SO.loc_code)) ord'
        + ' WHERE ord.trn_dt >= ''' + convert(varchar(10), @valid_from_dt, 101) + ''''
        + ' AND ord.trn_dt < dateadd(day, 1, ''' + convert(varchar(10), @valid_to_dt, 101) + ''')'
    IF @option = 'O'
        SET @sql = @sql + ' AND ord.status NOT IN (15, 18)'
    IF @option = 'C'
        SET @sql = @sql + ' AND ord.status IN (15, 18)'
    SET @sql = @sql + ' ' + isnull(@sqlsrt, '') + ' ORDER BY ord.ord_no'
    EXEC (@sql)
GO

-- Service orders, received from @valid_from_dt on, of handsets whose warranty is void, with the
-- warranty; @ser_ord (empty for all) keeps one order, @sqlsrt and @option as in spr_ser_inquiry_load
-- (clsSerInquiryLoadHandler.ListDataVoidWarranty)
CREATE PROCEDURE spr_ser_inquiry_load_void_warranty
    @valid_from_dt datetime,
    @sqlsrt varchar(4000),
    @option varchar(10),
    @ser_ord varchar(30)
AS
    SET NOCOUNT ON
    DECLARE @sql varchar(8000)
    SET @sql = 'SELECT * FROM (SELECT SO.ord_no, SO.trn_dt, SO.status, SO.custm_code, SO.mobile_slno, SO.model_code, SO.wksp_code,'
        + ' GW.void_wty, GW.wty_start_dt, GW.wty_end_dt, GW.last_ser_inv_no'
        + ' FROM tbl_ser_order SO INNER JOIN tbl_gen_warranty GW ON (GW.mobile_slno = SO.mobile_slno)'
        + ' WHERE GW.void_wty = ''Y'') ord'
        + ' WHERE ord.trn_dt >= ''' + convert(varchar(10), @valid_from_dt, 101) + ''''
    IF isnull(@ser_ord, '') <> ''
        SET @sql = @sql + ' AND ord.ord_no = ''' + replace(@ser_ord, '''', '''''') + ''''
    IF @option = 'O'
        SET @sql = @sql + ' AND ord.status NOT IN (15, 18)'
    IF @option = 'C'
        SET @sql = @sql + ' AND ord.status IN (15, 18)'
    SET @sql = @sql + ' ' + isnull(@sqlsrt, '') + ' ORDER BY ord.ord_no'
    EXEC (@sql)
GO

-- The service orders of a handset serial, newest first, with workshop and technician
-- (clsSerOrderHistoryHandler.ListData)
CREATE PROCEDURE spr_List_Ser_Order_History
    @mobile_slno varchar(30)
AS
    SET NOCOUNT ON
    SELECT OD.ord_no, OD.trn_dt, OD.status, OD.mobile_slno, OD.model_code, OD.stk_desc, OD.rpt_problem,
           OD.wksp_code, LOC.loc_name, OD.tech_code, US.user_name AS tech_name, OD.deliv_date, OD.remarks
    FROM tbl_ser_order OD
         INNER JOIN tbl_mst_location LOC ON (LOC.loc_code = OD.wksp_code)
         INNER JOIN tbl_mst_user US ON (US.user_code = OD.tech_code)
    WHERE OD.mobile_slno = @mobile_slno
    ORDER BY OD.trn_dt DESC
GO

-- Symptom ('symp') or fault ('faul') codes of the group master whose code starts with @gp_code and
-- whose description holds @gp_desc (clsSerSympFaultSearchHandler.ListData)
CREATE PROCEDURE spr_List_ser_symp_fault_search
    @gp_code_def varchar(4),
    @gp_code varchar(10) = '',
    @gp_desc varchar(500) = ''
AS
    SET NOCOUNT ON
    SELECT gp_code_def, gp_code, gp_desc
    FROM tbl_mst_group
    WHERE gp_code_def = @gp_code_def
      AND gp_code LIKE isnull(@gp_code, '') + '%'
      AND gp_desc LIKE '%' + isnull(@gp_desc, '') + '%'
    ORDER BY gp_code
GO

-- The circuit references of a part, with part and model descriptions (clsSerCctRefSearchHandler.ListData)
CREATE PROCEDURE spr_List_tbl_ser_cct_ref
    @stk_code varchar(35)
AS
    SET NOCOUNT ON
    SELECT REF.stk_code, STK.stk_desc AS part_desc, REF.model_code, MDL.model_desc, REF.cct_ref, REF.cct_desc,
           REF.repair_module, REF.ser_level, REF.ser_code
    FROM tbl_ser_cct_ref REF
         LEFT OUTER JOIN tbl_mst_stock STK ON (STK.stk_code = REF.stk_code)
         LEFT OUTER JOIN tbl_mst_model MDL ON (MDL.model_code = REF.model_code)
    WHERE REF.stk_code = @stk_code
    ORDER BY REF.cct_ref
GO

-- The items on promotion in a period: a promotion valid on any day from @valid_from_dt to
-- @valid_to_dt, of the model @model_code and the item @stk_code ('' or 'All' for any) and with
-- active flag @active ('' or 'All' for any) (clsSerPromotionInquiryHandler.ListData)
CREATE PROCEDURE spr_ser_promotion_inquiry
    @valid_from_dt datetime,
    @valid_to_dt datetime,
    @model_code varchar(20),
    @stk_code varchar(35),
    @active varchar(3)
AS
    SET NOCOUNT ON
    SELECT PRM.prmt_code, PRM.prmt_desc, PRM.valid_from_dt, PRM.valid_to_dt, PRM.active,
           STK.model_code, STK.stk_code, STK.stk_desc, STK.sel_price
    FROM tbl_mst_promotion PRM
         INNER JOIN tbl_mst_stock STK ON (STK.prmt_code = PRM.prmt_code)
    WHERE PRM.valid_from_dt < dateadd(day, 1, @valid_to_dt)
      AND PRM.valid_to_dt >= @valid_from_dt
      AND (isnull(@model_code, '') IN ('', 'All') OR STK.model_code = @model_code)
      AND (isnull(@stk_code, '') IN ('', 'All') OR STK.stk_code = @stk_code)
      AND (isnull(@active, '') IN ('', 'All') OR PRM.active = @active)
    ORDER BY PRM.prmt_code, STK.stk_code
GO

-- The invoice of a repaired order: the header, numbered in turn, and a line for each active estimate
-- line shown in the bill; the handset's warranty keeps the invoice number. @message returns the
-- invoice number (clsServiceInvoiceHandler.InsertServiceInvoice).
CREATE PROCEDURE spr_Insert_service_invoice
    @trn_dt datetime,
    @ord_no varchar(30),
    @custm_code int,
    @custm_name varchar(100),
    @phone1 varchar(100),
    @mobile_slno varchar(30),
    @model_code varchar(20),
    @maintenance_disc decimal(18,3),
    @wksp_charge decimal(18,3),
    @labour_charge decimal(18,3),
    @loaner_phone_cost decimal(18,3),
    @spare_charge_total decimal(18,3),
    @shw_disc decimal(18,3),
    @grand_total decimal(18,3),
    @redeem_amt decimal(18,3),
    @pmt_amt decimal(18,3),
    @cash decimal(18,3),
    @earned_lty_pts int,
    @total_lty_pts int,
    @redeem_pts int,
    @avail_kd decimal(18,3),
    @loaner_phone_returned char(1),
    @pmt_mode varchar(20),
    @src_code varchar(20),
    @src_gp_code varchar(20),
    @others varchar(20),
    @remarks varchar(500),
    @loc_code varchar(20),
    @user_code varchar(20),
    @message varchar(10) OUTPUT
AS
    SELECT @message = convert(varchar(10), isnull(max(convert(int, inv_no)), 0) + 1) FROM tbl_ser_invoice_hdr WHERE isnumeric(inv_no) = 1
    INSERT INTO tbl_ser_invoice_hdr (inv_no, loc_code, ord_no, trn_dt, maintenance_disc, shw_disc, wksp_charge, labour_charge,
        loaner_phone_cost, spare_charge_total, cash, model_code, mobile_slno, custm_code, custm_name, phone1, src_code,
        src_gp_code, pmt_mode, loaner_phone_returned, earned_lty_pts, total_lty_pts, redeem_pts, avail_kd, grand_total,
        redeem_amt, pmt_amt, remarks, others, user_code, created_by, upd_by)
    VALUES (@message, @loc_code, @ord_no, @trn_dt, @maintenance_disc, @shw_disc, @wksp_charge, @labour_charge,
        @loaner_phone_cost, @spare_charge_total, @cash, @model_code, @mobile_slno, @custm_code, @custm_name, @phone1, @src_code,
        @src_gp_code, @pmt_mode, @loaner_phone_returned, @earned_lty_pts, @total_lty_pts, @redeem_pts, @avail_kd, @grand_total,
        @redeem_amt, @pmt_amt, @remarks, @others, @user_code, @user_code, @user_code)
    INSERT INTO tbl_ser_invoice_det (inv_no, line_no, stk_code, qty, price, chargeable, stk_desc, show_in_bill)
    SELECT @message, SO.line_no, SO.part_code, SO.qty_received, SO.spares_charge, SO.chargeable, STK.stk_desc, SO.show_in_bill
    FROM tbl_ser_ord_estimate_det SO LEFT OUTER JOIN tbl_mst_stock STK ON (STK.stk_code = SO.part_code)
    WHERE SO.ord_no = @ord_no AND SO.active = 'Y' AND SO.show_in_bill = 'Y'
    UPDATE tbl_gen_warranty SET last_ser_inv_no = @message, upd_by = @user_code, upd_dt = getdate() WHERE mobile_slno = @mobile_slno
GO

-- The same invoice, recorded from the record page (clsServiceInvoiceHandler.RecordInsertServiceInvoice)
CREATE PROCEDURE spr_rec_Insert_service_invoice
    @trn_dt datetime,
    @ord_no varchar(30),
    @custm_code int,
    @custm_name varchar(100),
    @phone1 varchar(100),
    @mobile_slno varchar(30),
    @model_code varchar(20),
    @maintenance_disc decimal(18,3),
    @wksp_charge decimal(18,3),
    @labour_charge decimal(18,3),
    @loaner_phone_cost decimal(18,3),
    @spare_charge_total decimal(18,3),
    @shw_disc decimal(18,3),
    @grand_total decimal(18,3),
    @redeem_amt decimal(18,3),
    @pmt_amt decimal(18,3),
    @cash decimal(18,3),
    @earned_lty_pts int,
    @total_lty_pts int,
    @redeem_pts int,
    @avail_kd decimal(18,3),
    @loaner_phone_returned char(1),
    @pmt_mode varchar(20),
    @src_code varchar(20),
    @src_gp_code varchar(20),
    @others varchar(20),
    @remarks varchar(500),
    @loc_code varchar(20),
    @user_code varchar(20),
    @message varchar(10) OUTPUT
AS
    EXEC spr_Insert_service_invoice @trn_dt, @ord_no, @custm_code, @custm_name, @phone1, @mobile_slno, @model_code,
        @maintenance_disc, @wksp_charge, @labour_charge, @loaner_phone_cost, @spare_charge_total, @shw_disc, @grand_total,
        @redeem_amt, @pmt_amt, @cash, @earned_lty_pts, @total_lty_pts, @redeem_pts, @avail_kd, @loaner_phone_returned,
        @pmt_mode, @src_code, @src_gp_code, @others, @remarks, @loc_code, @user_code, @message OUTPUT
GO

-- A service purchase order: @strStockCodes, @strModelCodes and @strPOData (quantities) are
-- comma-separated lists in step. Unknown stock codes come back in @strStockCodeResult, unknown models
-- in @strModelCodeResult, and an order number already used in @strPOResult; only an order with none
-- of these is stored, one row per item (clsPurchaseOrderHandler.InsertPODetails).
CREATE PROCEDURE spr_ser_InsertPODetails
    @strPONum varchar(20),
    @strPODate varchar(10),
    @strStockCodes varchar(4000),
    @strModelCodes varchar(4000),
    @strPOData varchar(4000),
    @strLocation varchar(20),
    @strUserCode varchar(20),
    @strStockCodeResult varchar(2000) OUTPUT,
    @strModelCodeResult varchar(2000) OUTPUT,
    @strPOResult varchar(50) OUTPUT
AS
    SET NOCOUNT ON
    DECLARE @stocks varchar(4000), @models varchar(4000), @qtys varchar(4000)
    DECLARE @stk varchar(35), @model varchar(20), @qty varchar(10), @pass int
    SET @strStockCodeResult = ''
    SET @strModelCodeResult = ''
    SET @strPOResult = ''
    IF EXISTS (SELECT pur_ord_no FROM tbl_ser_pur_ord WHERE pur_ord_no = @strPONum)
        SET @strPOResult = @strPONum
    -- Pass 1 checks every item, pass 2 stores them
    SET @pass = 1
    WHILE @pass <= 2
    BEGIN
        SET @stocks = @strStockCodes + ','
        SET @models = @strModelCodes + ','
        SET @qtys = @strPOData + ','
        WHILE charindex(',', @stocks) > 0
        BEGIN
            SET @stk = ltrim(rtrim(substring(@stocks, 1, charindex(',', @stocks) - 1)))
            SET @model = ltrim(rtrim(substring(@models, 1, charindex(',', @models + ',') - 1)))
            SET @qty = ltrim(rtrim(substring(@qtys, 1, charindex(',', @qtys + ',') - 1)))
            SET @stocks = substring(@stocks, charindex(',', @stocks) + 1, 4000)
            SET @models = substring(@models, charindex(',', @models + ',') + 1, 4000)
            SET @qtys = substring(@qtys, charindex(',', @qtys + ',') + 1, 4000)
            IF @pass = 1
            BEGIN
                IF NOT EXISTS (SELECT stk_code FROM tbl_mst_stock WHERE stk_code = @stk)
                    SET @strStockCodeResult = @strStockCodeResult + CASE WHEN @strStockCodeResult = '' THEN '' ELSE ',' END + @stk
                IF NOT EXISTS (SELECT model_code FROM tbl_mst_model WHERE model_code = @model)
                    SET @strModelCodeResult = @strModelCodeResult + CASE WHEN @strModelCodeResult = '' THEN '' ELSE ',' END + @model
            END
            ELSE
                INSERT INTO tbl_ser_pur_ord (pur_ord_no, stk_code, pur_ord_dt, model_code, pur_ord_qty, total_rec_qty, loc_code, created_by)
                VALUES (@strPONum, @stk, convert(datetime, @strPODate, 101), @model, convert(int, @qty), 0, @strLocation, @strUserCode)
        END
        IF @strStockCodeResult <> '' OR @strModelCodeResult <> '' OR @strPOResult <> ''
            SET @pass = 3
        ELSE
            SET @pass = @pass + 1
    END
GO

-- The items of a purchase order for a location, with what is still to be received
-- (clsPurchaseOrderHandler.GetPurchaseOrderData)
CREATE PROCEDURE spr_Get_purchase_order_data
    @strPONumber varchar(20),
    @strLocation varchar(20)
AS
    SET NOCOUNT ON
    SELECT PO.pur_ord_no, PO.pur_ord_dt, PO.stk_code, STK.stk_desc, PO.model_code, PO.pur_ord_qty, PO.total_rec_qty,
           PO.pur_ord_qty - PO.total_rec_qty AS pending_qty, PO.loc_code
    FROM tbl_ser_pur_ord PO LEFT OUTER JOIN tbl_mst_stock STK ON (STK.stk_code = PO.stk_code)
    WHERE PO.pur_ord_no = @strPONumber AND PO.loc_code = @strLocation
    ORDER BY PO.stk_code
GO

-- A receipt against a purchase order of the location: @strPORecData lists stk_code:qty items,
-- comma-separated. RETURN 1 when the location has no such order. Items not on the order or beyond
-- what is still to be received come back in @strStkCodeResult, and then nothing is stored; otherwise
-- each item adds to the order's received quantity and to the location's stock. RETURN 0.
-- (clsPurchaseOrderHandler.InsertPORecDetails)
CREATE PROCEDURE spr_ser_InsertPORecDetails
    @strPONum varchar(20),
    @strPORecData varchar(4000),
    @strLocation varchar(20),
    @strUserCode varchar(20),
    @strStkCodeResult varchar(3000) OUTPUT
AS
    SET NOCOUNT ON
    DECLARE @items varchar(4000), @item varchar(100), @stk varchar(35), @qty int, @pass int
    SET @strStkCodeResult = ''
    IF NOT EXISTS (SELECT pur_ord_no FROM tbl_ser_pur_ord WHERE pur_ord_no = @strPONum AND loc_code = @strLocation)
        RETURN 1
    SET @pass = 1
    WHILE @pass <= 2
    BEGIN
        SET @items = @strPORecData + ','
        WHILE charindex(',', @items) > 0
        BEGIN
            SET @item = ltrim(rtrim(substring(@items, 1, charindex(',', @items) - 1)))
            SET @items = substring(@items, charindex(',', @items) + 1, 4000)
            IF @item <> ''
            BEGIN
                SET @stk = substring(@item, 1, charindex(':', @item + ':') - 1)
                SET @qty = convert(int, substring(@item, charindex(':', @item + ':') + 1, 10))
                IF @pass = 1
                BEGIN
                    IF NOT EXISTS (SELECT stk_code FROM tbl_ser_pur_ord WHERE pur_ord_no = @strPONum AND stk_code = @stk
                                   AND pur_ord_qty - total_rec_qty >= @qty)
                        SET @strStkCodeResult = @strStkCodeResult + CASE WHEN @strStkCodeResult = '' THEN '' ELSE ',' END + @stk
                END
                ELSE
                BEGIN
                    UPDATE tbl_ser_pur_ord SET total_rec_qty = total_rec_qty + @qty WHERE pur_ord_no = @strPONum AND stk_code = @stk
                    UPDATE tbl_gen_stock_on_hand SET qty = qty + @qty, upd_by = @strUserCode, upd_dt = getdate()
                    WHERE loc_code = @strLocation AND stk_code = @stk AND mobile_type = 'SL'
                    IF @@ROWCOUNT = 0
                        INSERT INTO tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty, upd_by, created_by)
                        VALUES (@strLocation, @stk, 'SL', @qty, @strUserCode, @strUserCode)
                END
            END
        END
        IF @strStkCodeResult <> ''
            SET @pass = 3
        ELSE
            SET @pass = @pass + 1
    END
    RETURN 0
GO
