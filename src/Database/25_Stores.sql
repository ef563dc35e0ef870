-- Stores: receipts, transfers, adjustments, requisitions, store reports and exports
-- (clsStoreAcc_Trn, clsStoreBusinessRulesHandler, clsStoreBulk_Trn, clsStrAdjInquiryHandler,
-- clsShowroomCreate_Trn, clsShwReqStatus, clsStoreReportsHandler, clsIntegration).
-- Lists arrive comma-separated; @catCode is a quoted list such as '01','02' ('' or '''' = no constraint).
-- Documents are numbered from tbl_gen_transaction_def: TR transfers, RC receipts, AD adjustments,
-- RQ requisition receipts, then eight digits. Phones move as their serial's row in tbl_gen_warranty
-- (loc_code, mobile_type: SL saleable, US used, ST stolen) and as one unit of tbl_gen_stock_on_hand;
-- accessories and spares as quantities of tbl_gen_stock_on_hand (mobile_type SL).

-- Customs policies of imports (clsStoreBulk_Trn.insertPolicy)
CREATE TABLE dbo.tbl_pur_policy (
    policy_no varchar(30) NOT NULL,
    custom_cost int NULL,
    shipping_cost int NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_pur_policy PRIMARY KEY (policy_no)
)
GO

-- Lines of an import purchase invoice (clsStoreBulk_Trn.insertPurchase)
CREATE TABLE dbo.tbl_pur_invoice_det (
    aub_no varchar(30) NOT NULL,
    line_no int NOT NULL,
    stk_code varchar(35) NULL,
    qty int NULL,
    unit_price decimal(18,3) NULL,
    final_price decimal(18,3) NULL,
    CONSTRAINT PK_tbl_pur_invoice_det PRIMARY KEY (aub_no, line_no)
)
GO

-- Number of items in a comma-separated list
CREATE FUNCTION dbo.fn_str_list_count(@list varchar(max))
RETURNS int
AS
BEGIN
    IF @list IS NULL OR LTRIM(RTRIM(@list)) = ''
        RETURN 0
    RETURN LEN(@list) - LEN(REPLACE(@list, ',', '')) + 1
END
GO

-- The @n-th item (from 1) of a comma-separated list, trimmed; '' past the end
CREATE FUNCTION dbo.fn_str_list_item(@list varchar(max), @n int)
RETURNS varchar(500)
AS
BEGIN
    DECLARE @rest varchar(max)
    DECLARE @pos int
    DECLARE @i int
    SET @rest = ISNULL(@list, '')
    SET @i = 1
    WHILE @i < @n
    BEGIN
        SET @pos = CHARINDEX(',', @rest)
        IF @pos = 0
            RETURN ''
        SET @rest = SUBSTRING(@rest, @pos + 1, LEN(@rest))
        SET @i = @i + 1
    END
    SET @pos = CHARINDEX(',', @rest)
    IF @pos > 0
        SET @rest = LEFT(@rest, @pos - 1)
    RETURN LTRIM(RTRIM(@rest))
END
GO

-- 1 when a category is in the quoted list @catCode, is the one code it gives, or the list is empty (or All)
CREATE FUNCTION dbo.fn_str_cat_allowed(@cat varchar(20), @catCode varchar(max))
RETURNS int
AS
BEGIN
    IF ISNULL(@catCode, '') = '' OR @catCode = '''''' OR @catCode = 'All'
        RETURN 1
    IF CHARINDEX('''', @catCode) = 0
        RETURN CASE WHEN @catCode = @cat THEN 1 ELSE 0 END
    IF CHARINDEX('''' + @cat + '''', @catCode) > 0
        RETURN 1
    RETURN 0
END
GO

-- The next document number of a kind (TR, RC, AD, RQ)
CREATE PROCEDURE spr_str_next_no
    @trn_type varchar(20),
    @doc_no varchar(10) OUTPUT
AS
    DECLARE @next int
    UPDATE tbl_gen_transaction_def SET next_no = next_no + 1 WHERE trn_type = @trn_type
    IF @@ROWCOUNT = 0
        INSERT INTO tbl_gen_transaction_def (trn_type, next_no) VALUES (@trn_type, 1)
    SELECT @next = next_no FROM tbl_gen_transaction_def WHERE trn_type = @trn_type
    SET @doc_no = @trn_type + RIGHT('00000000' + CONVERT(varchar(8), @next), 8)
GO

-- Adds @qty (negative takes away) to the stock on hand of a location
CREATE PROCEDURE spr_str_stock_change
    @loc_code varchar(20),
    @stk_code varchar(35),
    @mobile_type varchar(2),
    @qty int,
    @user_code varchar(20)
AS
    UPDATE tbl_gen_stock_on_hand SET qty = ISNULL(qty, 0) + @qty, upd_by = @user_code, upd_dt = getdate()
    WHERE loc_code = @loc_code AND stk_code = @stk_code AND mobile_type = @mobile_type
    IF @@ROWCOUNT = 0
        INSERT INTO tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty, created_by, upd_by)
        VALUES (@loc_code, @stk_code, @mobile_type, @qty, @user_code, @user_code)
GO

-- Checks and, unless @blnValidateOnly, makes a transfer: serials (and spare serials) at @strFromLoc
-- of an allowed category, stock lines with enough on hand there. What fails is listed in the
-- results and nothing is written. @strTransferNo: an existing number to add to, or '' for a new one.
CREATE PROCEDURE spr_str_transfer_core
    @strMobileSerialNos varchar(max),
    @strMobileTypes varchar(max),
    @strStockCodes varchar(max),
    @strQtys varchar(max),
    @strSpareSerialNos varchar(max),
    @strRemarks varchar(500),
    @strDriverCode varchar(20),
    @strIssueLocCode varchar(20),
    @strReceiveLocCode varchar(20),
    @strFromLoc varchar(20),
    @strToLoc varchar(20),
    @strLocCode varchar(20),
    @strUserCode varchar(20),
    @catCode varchar(4000),
    @strYearlySn varchar(20),
    @strStockCode varchar(35),
    @blnValidateOnly int,
    @strMobileSrNoResult varchar(4000) OUTPUT,
    @strStockCodesResult varchar(4000) OUTPUT,
    @strQtyResult varchar(4000) OUTPUT,
    @strTransferNo varchar(10) OUTPUT
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @item varchar(500)
    DECLARE @stk varchar(35)
    DECLARE @type varchar(2)
    DECLARE @qty int
    DECLARE @line int
    DECLARE @serials varchar(max)
    SET @strMobileSrNoResult = ''
    SET @strStockCodesResult = ''
    SET @strQtyResult = ''
    SET @serials = ISNULL(@strMobileSerialNos, '')
    IF ISNULL(@strSpareSerialNos, '') <> ''
        SET @serials = @serials + CASE WHEN @serials = '' THEN '' ELSE ',' END + @strSpareSerialNos
    SET @n = dbo.fn_str_list_count(@serials)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @item = dbo.fn_str_list_item(@serials, @i)
        IF NOT EXISTS (SELECT * FROM tbl_gen_warranty w INNER JOIN tbl_mst_stock s ON s.stk_code = w.stk_code
                       WHERE w.mobile_slno = @item AND w.loc_code = @strFromLoc
                         AND (ISNULL(@strStockCode, '') = '' OR w.stk_code = @strStockCode)
                         AND dbo.fn_str_cat_allowed(s.cat_code, @catCode) = 1)
            SET @strMobileSrNoResult = @strMobileSrNoResult + CASE WHEN @strMobileSrNoResult = '' THEN '' ELSE ',' END + @item
        SET @i = @i + 1
    END
    SET @n = dbo.fn_str_list_count(@strStockCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @stk = dbo.fn_str_list_item(@strStockCodes, @i)
        SET @qty = CONVERT(int, dbo.fn_str_list_item(@strQtys, @i))
        IF NOT EXISTS (SELECT * FROM tbl_mst_stock WHERE stk_code = @stk AND dbo.fn_str_cat_allowed(cat_code, @catCode) = 1)
           OR @qty <= 0
           OR ISNULL((SELECT qty FROM tbl_gen_stock_on_hand WHERE loc_code = @strFromLoc AND stk_code = @stk AND mobile_type = 'SL'), 0) < @qty
        BEGIN
            SET @strStockCodesResult = @strStockCodesResult + CASE WHEN @strStockCodesResult = '' THEN '' ELSE ',' END + @stk
            SET @strQtyResult = @strQtyResult + CASE WHEN @strQtyResult = '' THEN '' ELSE ',' END + CONVERT(varchar(10), @qty)
        END
        SET @i = @i + 1
    END
    IF @strMobileSrNoResult <> '' OR @strStockCodesResult <> '' OR @blnValidateOnly = 1
        RETURN
    IF ISNULL(@strTransferNo, '') = ''
        EXEC spr_str_next_no 'TR', @strTransferNo OUTPUT
    IF NOT EXISTS (SELECT * FROM tbl_str_transfer_hdr WHERE trf_no = @strTransferNo)
        INSERT INTO tbl_str_transfer_hdr (trf_no, remarks, yearly_sn, drv_code, trn_dt, mobile_type, issue_loc_code, receive_loc_code, loc_code, user_code)
        VALUES (@strTransferNo, @strRemarks, @strYearlySn, @strDriverCode, getdate(), dbo.fn_str_list_item(@strMobileTypes, 1),
                @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode)
    SELECT @line = ISNULL(MAX(line_no), 0) FROM tbl_str_transfer_det WHERE trf_no = @strTransferNo
    SET @n = dbo.fn_str_list_count(@serials)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @item = dbo.fn_str_list_item(@serials, @i)
        SELECT @stk = stk_code, @type = mobile_type FROM tbl_gen_warranty WHERE mobile_slno = @item
        IF @i <= dbo.fn_str_list_count(@strMobileSerialNos)
        BEGIN
            SET @line = @line + 1
            INSERT INTO tbl_str_transfer_det (mobile_slno, from_loc_code, to_loc_code, trf_no, mobile_type, qty, line_no, stk_code)
            VALUES (@item, @strFromLoc, NULLIF(@strToLoc, ''), @strTransferNo, @type, 1, @line, @stk)
            EXEC spr_str_stock_change @strFromLoc, @stk, @type, -1, @strUserCode
            IF ISNULL(@strToLoc, '') <> ''
                EXEC spr_str_stock_change @strToLoc, @stk, @type, 1, @strUserCode
        END
        UPDATE tbl_gen_warranty SET loc_code = NULLIF(@strToLoc, ''), upd_by = @strUserCode, upd_dt = getdate() WHERE mobile_slno = @item
        SET @i = @i + 1
    END
    SET @n = dbo.fn_str_list_count(@strStockCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @stk = dbo.fn_str_list_item(@strStockCodes, @i)
        SET @qty = CONVERT(int, dbo.fn_str_list_item(@strQtys, @i))
        SET @line = @line + 1
        INSERT INTO tbl_str_transfer_det (mobile_slno, from_loc_code, to_loc_code, trf_no, mobile_type, qty, line_no, stk_code)
        VALUES (NULL, @strFromLoc, NULLIF(@strToLoc, ''), @strTransferNo, 'SL', @qty, @line, @stk)
        SET @qty = @qty * -1
        EXEC spr_str_stock_change @strFromLoc, @stk, 'SL', @qty, @strUserCode
        SET @qty = @qty * -1
        IF ISNULL(@strToLoc, '') <> ''
            EXEC spr_str_stock_change @strToLoc, @stk, 'SL', @qty, @strUserCode
        SET @i = @i + 1
    END
GO

-- Transfer of phones, accessories and spares from the issuing to the receiving location
CREATE PROCEDURE spr_Generate_transferNo
    @strMobileSerialNos varchar(max), @strMobileTypes varchar(max), @strStockCodes varchar(max), @strQtys varchar(max),
    @strRemarks varchar(500), @strDriverCode varchar(20), @strIssueLocCode varchar(20), @strReceiveLocCode varchar(20),
    @strLocCode varchar(20), @strUserCode varchar(20), @catCode varchar(4000),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(4000) OUTPUT,
    @strTransferNo varchar(10) OUTPUT, @strYearlySn varchar(20)
AS
    SET @strTransferNo = ''
    EXEC spr_str_transfer_core @strMobileSerialNos, @strMobileTypes, @strStockCodes, @strQtys, '', @strRemarks, @strDriverCode,
        @strIssueLocCode, @strReceiveLocCode, @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode, @catCode, @strYearlySn, '', 0,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @strTransferNo OUTPUT
GO

-- The same, where the serials are spare parts with serial numbers
CREATE PROCEDURE spr_Generate_transferNo_with_serial_spare
    @strMobileSerialNos varchar(max), @strMobileTypes varchar(max), @strStockCodes varchar(max), @strQtys varchar(max),
    @strRemarks varchar(500), @strDriverCode varchar(20), @strIssueLocCode varchar(20), @strReceiveLocCode varchar(20),
    @strLocCode varchar(20), @strUserCode varchar(20), @catCode varchar(4000),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(4000) OUTPUT,
    @strTransferNo varchar(10) OUTPUT, @strYearlySn varchar(20)
AS
    EXEC spr_Generate_transferNo @strMobileSerialNos, @strMobileTypes, @strStockCodes, @strQtys, @strRemarks,
        @strDriverCode, @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode, @catCode,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT,
        @strTransferNo OUTPUT, @strYearlySn
GO

-- The same, numbered with the yearly serial the page gives when it is free
CREATE PROCEDURE spr_Generate_transferNoByTrnNo
    @strMobileSerialNos varchar(max), @strMobileTypes varchar(max), @strStockCodes varchar(max), @strQtys varchar(max),
    @strRemarks varchar(500), @strDriverCode varchar(20), @strIssueLocCode varchar(20), @strReceiveLocCode varchar(20),
    @strLocCode varchar(20), @strUserCode varchar(20), @catCode varchar(4000),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(4000) OUTPUT,
    @strTransferNo varchar(10) OUTPUT, @strYearlySn varchar(20)
AS
    SET @strTransferNo = ''
    IF ISNULL(@strYearlySn, '') <> '' AND NOT EXISTS (SELECT * FROM tbl_str_transfer_hdr WHERE trf_no = @strYearlySn)
        SET @strTransferNo = @strYearlySn
    EXEC spr_str_transfer_core @strMobileSerialNos, @strMobileTypes, @strStockCodes, @strQtys, '', @strRemarks, @strDriverCode,
        @strIssueLocCode, @strReceiveLocCode, @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode, @catCode, @strYearlySn, '', 0,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @strTransferNo OUTPUT
GO

-- Third-party transfer: the note names the issuing and receiving locations, the goods move
-- from @strIssueLocCode1 to @strReceiveLocCode1 (those of the note when blank)
CREATE PROCEDURE spr_Generate_transferNo3thParty
    @strMobileSerialNos varchar(max), @strMobileTypes varchar(max), @strStockCodes varchar(max), @strQtys varchar(max),
    @strRemarks varchar(500), @strDriverCode varchar(20), @strIssueLocCode varchar(20), @strReceiveLocCode varchar(20),
    @strLocCode varchar(20), @strUserCode varchar(20), @catCode varchar(4000),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(4000) OUTPUT,
    @strTransferNo varchar(10) OUTPUT, @strYearlySn varchar(20), @strIssueLocCode1 varchar(20), @strReceiveLocCode1 varchar(20)
AS
    DECLARE @from varchar(20)
    DECLARE @to varchar(20)
    SET @from = ISNULL(NULLIF(@strIssueLocCode1, ''), @strIssueLocCode)
    SET @to = ISNULL(NULLIF(@strReceiveLocCode1, ''), @strReceiveLocCode)
    SET @strTransferNo = ''
    EXEC spr_str_transfer_core @strMobileSerialNos, @strMobileTypes, @strStockCodes, @strQtys, '', @strRemarks, @strDriverCode,
        @strIssueLocCode, @strReceiveLocCode, @from, @to, @strLocCode, @strUserCode, @catCode, @strYearlySn, '', 0,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @strTransferNo OUTPUT
GO

-- The same with the serials of the spare parts that go with the stock lines
CREATE PROCEDURE spr_Generate_transferNo3thParty_with_serials
    @strMobileSerialNos varchar(max), @strMobileTypes varchar(max), @strStockCodes varchar(max), @strQtys varchar(max),
    @strRemarks varchar(500), @strDriverCode varchar(20), @strIssueLocCode varchar(20), @strReceiveLocCode varchar(20),
    @strLocCode varchar(20), @strUserCode varchar(20), @catCode varchar(4000),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(4000) OUTPUT,
    @strTransferNo varchar(10) OUTPUT, @strYearlySn varchar(20), @strIssueLocCode1 varchar(20), @strReceiveLocCode1 varchar(20),
    @strSpareSerialNos varchar(max)
AS
    DECLARE @from varchar(20)
    DECLARE @to varchar(20)
    SET @from = ISNULL(NULLIF(@strIssueLocCode1, ''), @strIssueLocCode)
    SET @to = ISNULL(NULLIF(@strReceiveLocCode1, ''), @strReceiveLocCode)
    SET @strTransferNo = ''
    EXEC spr_str_transfer_core @strMobileSerialNos, @strMobileTypes, @strStockCodes, @strQtys, @strSpareSerialNos, @strRemarks, @strDriverCode,
        @strIssueLocCode, @strReceiveLocCode, @from, @to, @strLocCode, @strUserCode, @catCode, @strYearlySn, '', 0,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @strTransferNo OUTPUT
GO

-- Transfer of phones with the accessories of their models: the accessories are first received
-- at the issuing location (@strReceiptNo), then go on the same transfer
CREATE PROCEDURE spr_Generate_transferNoWithAcc
    @strMobileSerialNos varchar(max), @strMobileTypes varchar(max), @strStockCodes varchar(max), @strQtys varchar(max),
    @strRemarks varchar(500), @strDriverCode varchar(20), @strIssueLocCode varchar(20), @strReceiveLocCode varchar(20),
    @strLocCode varchar(20), @strUserCode varchar(20), @catCode varchar(4000),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(4000) OUTPUT,
    @strTransferNo varchar(10) OUTPUT, @strYearlySn varchar(20), @strAccCodes varchar(max), @strAccQtys varchar(max),
    @strReceiptNo varchar(10) OUTPUT
AS
    DECLARE @codes varchar(max)
    DECLARE @qtys varchar(max)
    SET @strTransferNo = ''
    SET @strReceiptNo = ''
    EXEC spr_str_transfer_core @strMobileSerialNos, @strMobileTypes, @strStockCodes, @strQtys, '', @strRemarks, @strDriverCode,
        @strIssueLocCode, @strReceiveLocCode, @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode, @catCode, @strYearlySn, '', 1,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @strTransferNo OUTPUT
    IF @strMobileSrNoResult <> '' OR @strStockCodesResult <> ''
        RETURN
    SET @codes = ISNULL(@strStockCodes, '')
    SET @qtys = ISNULL(@strQtys, '')
    IF ISNULL(@strAccCodes, '') <> ''
    BEGIN
        EXEC spr_Generate_acc_receipt @strAccCodes, @strAccQtys, @strRemarks, @strIssueLocCode, @strUserCode, @strReceiptNo OUTPUT
        SET @codes = @codes + CASE WHEN @codes = '' THEN '' ELSE ',' END + @strAccCodes
        SET @qtys = @qtys + CASE WHEN @qtys = '' THEN '' ELSE ',' END + @strAccQtys
    END
    EXEC spr_str_transfer_core @strMobileSerialNos, @strMobileTypes, @codes, @qtys, '', @strRemarks, @strDriverCode,
        @strIssueLocCode, @strReceiveLocCode, @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode, @catCode, @strYearlySn, '', 0,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @strTransferNo OUTPUT
GO

-- Transfer of phones, and of their accessories on a second transfer (@strTransferNoAuto)
CREATE PROCEDURE spr_Generate_transferNoWithAccTransfer
    @strMobileSerialNos varchar(max), @strMobileTypes varchar(max), @strStockCodes varchar(max), @strQtys varchar(max),
    @strRemarks varchar(500), @strDriverCode varchar(20), @strIssueLocCode varchar(20), @strReceiveLocCode varchar(20),
    @strLocCode varchar(20), @strUserCode varchar(20), @catCode varchar(4000),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(4000) OUTPUT,
    @strTransferNo varchar(10) OUTPUT, @strYearlySn varchar(20), @strAccCodes varchar(max), @strAccQtys varchar(max),
    @strTransferNoAuto varchar(10) OUTPUT
AS
    SET @strTransferNo = ''
    SET @strTransferNoAuto = ''
    EXEC spr_str_transfer_core '', '', @strAccCodes, @strAccQtys, '', @strRemarks, @strDriverCode,
        @strIssueLocCode, @strReceiveLocCode, @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode, @catCode, @strYearlySn, '', 1,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @strTransferNoAuto OUTPUT
    IF @strStockCodesResult <> ''
        RETURN
    EXEC spr_str_transfer_core @strMobileSerialNos, @strMobileTypes, @strStockCodes, @strQtys, '', @strRemarks, @strDriverCode,
        @strIssueLocCode, @strReceiveLocCode, @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode, @catCode, @strYearlySn, '', 0,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @strTransferNo OUTPUT
    IF @strTransferNo <> '' AND ISNULL(@strAccCodes, '') <> ''
        EXEC spr_str_transfer_core '', '', @strAccCodes, @strAccQtys, '', @strRemarks, @strDriverCode,
            @strIssueLocCode, @strReceiveLocCode, @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode, @catCode, @strYearlySn, '', 0,
            @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @strTransferNoAuto OUTPUT
GO

-- Used phones handed to a partner: they leave the issuing location for no location of ours
CREATE PROCEDURE spr_GenerateUsedPhoneTransfer
    @strMobileSerialNos varchar(max), @strMobileTypes varchar(max), @strYearlySn varchar(20), @strRemarks varchar(500),
    @strIssueLocCode varchar(20), @strLocCode varchar(20), @strUserCode varchar(20), @strTransferNo varchar(10) OUTPUT
AS
    DECLARE @r1 varchar(4000)
    DECLARE @r2 varchar(4000)
    DECLARE @r3 varchar(4000)
    SET @strTransferNo = ''
    IF EXISTS (SELECT * FROM tbl_gen_warranty WHERE mobile_type <> 'US'
               AND CHARINDEX(',' + mobile_slno + ',', ',' + REPLACE(@strMobileSerialNos, ' ', '') + ',') > 0)
        RETURN
    EXEC spr_str_transfer_core @strMobileSerialNos, @strMobileTypes, '', '', '', @strRemarks, '',
        @strIssueLocCode, '', @strIssueLocCode, '', @strLocCode, @strUserCode, '', @strYearlySn, '', 0,
        @r1 OUTPUT, @r2 OUTPUT, @r3 OUTPUT, @strTransferNo OUTPUT
GO

-- Checks a transfer before it is made; @blnError is '' when all is valid
CREATE PROCEDURE spr_Validate_transfer_data
    @strMobileSerialNos varchar(max), @strStockCodes varchar(max), @strQtys varchar(max),
    @strLocationCode varchar(20), @strLocCodeDest varchar(20),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(1000) OUTPUT,
    @blnError varchar(10) OUTPUT
AS
    DECLARE @no varchar(10)
    SET @no = ''
    EXEC spr_str_transfer_core @strMobileSerialNos, '', @strStockCodes, @strQtys, '', '', '',
        @strLocationCode, @strLocCodeDest, @strLocationCode, @strLocCodeDest, '', '', '', '', '', 1,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @no OUTPUT
    SET @blnError = ''
    IF @strMobileSrNoResult <> '' OR @strStockCodesResult <> ''
       OR ISNULL(@strLocationCode, '') = ISNULL(@strLocCodeDest, '')
       OR NOT EXISTS (SELECT * FROM tbl_mst_location WHERE loc_code = @strLocCodeDest)
        SET @blnError = '1'
GO

-- Preview of the phones of a transfer
CREATE PROCEDURE spr_Get_trans_mobile_data
    @strMobileData varchar(max)
AS
    SELECT w.mobile_slno, w.stk_code, s.stk_desc, w.model_code, w.mobile_type, w.loc_code
    FROM tbl_gen_warranty w LEFT OUTER JOIN tbl_mst_stock s ON s.stk_code = w.stk_code
    WHERE CHARINDEX(',' + w.mobile_slno + ',', ',' + REPLACE(@strMobileData, ' ', '') + ',') > 0
    ORDER BY w.mobile_slno
GO

-- Transfer-note header for display: names of the driver, locations and user
CREATE PROCEDURE spr_GetTransferNo_hdr_info
    @strTransNo varchar(30),
    @strTrn_dt datetime OUTPUT,
    @strDriverName varchar(50) OUTPUT,
    @strRemarks varchar(250) OUTPUT,
    @strLocation varchar(50) OUTPUT,
    @strIssueLocationName varchar(250) OUTPUT,
    @strReceiveLocationName varchar(50) OUTPUT,
    @strUserName varchar(50) OUTPUT
AS
    SELECT @strTrn_dt = h.trn_dt, @strDriverName = ISNULL(d.drv_name, h.drv_code), @strRemarks = h.remarks,
           @strLocation = l.loc_name, @strIssueLocationName = li.loc_name, @strReceiveLocationName = lr.loc_name,
           @strUserName = ISNULL(u.user_name, h.user_code)
    FROM tbl_str_transfer_hdr h
    LEFT OUTER JOIN tbl_mst_driver d ON d.drv_code = h.drv_code
    LEFT OUTER JOIN tbl_mst_location l ON l.loc_code = h.loc_code
    LEFT OUTER JOIN tbl_mst_location li ON li.loc_code = h.issue_loc_code
    LEFT OUTER JOIN tbl_mst_location lr ON lr.loc_code = h.receive_loc_code
    LEFT OUTER JOIN tbl_mst_user u ON u.user_code = h.user_code
    WHERE h.trf_no = @strTransNo
GO

-- Lines of a transfer note
CREATE PROCEDURE spr_GetTransferNo_details
    @strTransNo varchar(30)
AS
    SELECT d.line_no, d.mobile_slno, d.stk_code, s.stk_desc, s.model_code, d.mobile_type, d.qty, d.from_loc_code, d.to_loc_code
    FROM tbl_str_transfer_det d LEFT OUTER JOIN tbl_mst_stock s ON s.stk_code = d.stk_code
    WHERE d.trf_no = @strTransNo
    ORDER BY d.line_no
GO

-- Item-grid check of accessories and spares: the lines that pass, with what is on hand at @srcLoc
-- (when given, it must cover the quantity); the others go to tempError
CREATE PROCEDURE spr_Get_acc_valid_data
    @strStockCodes varchar(max),
    @strQtys varchar(max),
    @catCode varchar(4000) = '',
    @srcLoc varchar(20) = NULL,
    @strSerials varchar(max) = ''
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @stk varchar(35)
    DECLARE @qty int
    DECLARE @serial varchar(100)
    DECLARE @lines TABLE (line_no int, stk_code varchar(35), qty int, serial varchar(100))
    DELETE FROM tempError
    SET @n = dbo.fn_str_list_count(@strStockCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @stk = dbo.fn_str_list_item(@strStockCodes, @i)
        SET @qty = CONVERT(int, dbo.fn_str_list_item(@strQtys, @i))
        SET @serial = dbo.fn_str_list_item(@strSerials, @i)
        IF NOT EXISTS (SELECT * FROM tbl_mst_stock WHERE stk_code = @stk AND active = 'Y' AND dbo.fn_str_cat_allowed(cat_code, @catCode) = 1)
            INSERT INTO tempError (error_code, error_desc) VALUES (@stk, 'Unknown stock code')
        ELSE IF @qty <= 0
            INSERT INTO tempError (error_code, error_desc) VALUES (@stk, 'Wrong quantity')
        ELSE IF @srcLoc IS NOT NULL AND ISNULL((SELECT qty FROM tbl_gen_stock_on_hand WHERE loc_code = @srcLoc AND stk_code = @stk AND mobile_type = 'SL'), 0) < @qty
            INSERT INTO tempError (error_code, error_desc) VALUES (@stk, 'Not enough stock')
        ELSE IF @serial <> '' AND NOT EXISTS (SELECT * FROM tbl_gen_warranty WHERE mobile_slno = @serial AND stk_code = @stk)
            INSERT INTO tempError (error_code, error_desc) VALUES (@serial, 'Unknown serial')
        ELSE
            INSERT INTO @lines (line_no, stk_code, qty, serial) VALUES (@i, @stk, @qty, @serial)
        SET @i = @i + 1
    END
    SELECT l.stk_code, s.stk_desc, s.cat_code, l.qty, l.serial AS mobile_slno,
           (SELECT SUM(h.qty) FROM tbl_gen_stock_on_hand h WHERE h.loc_code = @srcLoc AND h.stk_code = l.stk_code AND h.mobile_type = 'SL') AS qty_on_hand
    FROM @lines l INNER JOIN tbl_mst_stock s ON s.stk_code = l.stk_code
    ORDER BY l.line_no
GO

-- The same with the serial of each spare line
CREATE PROCEDURE spr_Get_acc_valid_data_with_serial
    @strStockCodes varchar(max),
    @strQtys varchar(max),
    @catCode varchar(4000),
    @strSerials varchar(max)
AS
    EXEC spr_Get_acc_valid_data @strStockCodes, @strQtys, @catCode, NULL, @strSerials
GO

-- Item-grid check of units (models): the models that pass; the others go to tempError
CREATE PROCEDURE spr_Get_unit_valid_data
    @strModelCodes varchar(max),
    @strQtys varchar(max),
    @catCode varchar(4000)
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @model varchar(20)
    DECLARE @lines TABLE (line_no int, model_code varchar(20), qty int)
    DELETE FROM tempError
    SET @n = dbo.fn_str_list_count(@strModelCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @model = dbo.fn_str_list_item(@strModelCodes, @i)
        IF EXISTS (SELECT * FROM tbl_mst_model WHERE model_code = @model AND active = 'Y')
            INSERT INTO @lines (line_no, model_code, qty) VALUES (@i, @model, CONVERT(int, dbo.fn_str_list_item(@strQtys, @i)))
        ELSE
            INSERT INTO tempError (error_code, error_desc) VALUES (@model, 'Unknown model code')
        SET @i = @i + 1
    END
    SELECT l.model_code, m.model_desc, l.qty
    FROM @lines l INNER JOIN tbl_mst_model m ON m.model_code = l.model_code
    ORDER BY l.line_no
GO

-- A spare serial of a stock code
CREATE PROCEDURE spr_check_serial_spare
    @mobile_slno varchar(30),
    @stk_code varchar(35)
AS
    SELECT mobile_slno, stk_code, loc_code, mobile_type FROM tbl_gen_warranty
    WHERE mobile_slno = @mobile_slno AND stk_code = @stk_code
GO

-- Where a spare serial is
CREATE PROCEDURE spr_str_check_spare_serial
    @mobile_slno varchar(30)
AS
    SELECT w.mobile_slno, w.stk_code, w.loc_code, l.loc_name
    FROM tbl_gen_warranty w LEFT OUTER JOIN tbl_mst_location l ON l.loc_code = w.loc_code
    WHERE w.mobile_slno = @mobile_slno
GO

-- Checks and, unless @blnValidateOnly, makes an adjustment at @strLocCode. @strAdjType I adds,
-- anything else takes away. Serials: out (normal) must be saleable at the location and leave it;
-- in (normal) must be known and at no location, @strWtyData giving their warranty months.
-- Stolen (@blnStolen): out marks a saleable phone at the location ST, in brings an ST phone back to SL.
-- Stock lines: a known code; out needs the quantity on hand.
CREATE PROCEDURE spr_str_adjust_core
    @strMobileSerialNos varchar(max),
    @strWtyData varchar(max),
    @strStockCodes varchar(max),
    @strQtys varchar(max),
    @strAdjType varchar(20),
    @strRemarks varchar(500),
    @strLocCode varchar(20),
    @strUserCode varchar(20),
    @catCode varchar(4000),
    @blnStolen int,
    @blnValidateOnly int,
    @strMobileSrNoResult varchar(4000) OUTPUT,
    @strStockCodesResult varchar(4000) OUTPUT,
    @strQtyResult varchar(4000) OUTPUT,
    @strAdjustNo varchar(10) OUTPUT
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @item varchar(500)
    DECLARE @stk varchar(35)
    DECLARE @model varchar(20)
    DECLARE @cat varchar(20)
    DECLARE @type varchar(2)
    DECLARE @qty int
    DECLARE @sign int
    DECLARE @wty varchar(10)
    SET @strMobileSrNoResult = ''
    SET @strStockCodesResult = ''
    SET @strQtyResult = ''
    SET @sign = CASE WHEN @strAdjType = 'I' THEN 1 ELSE -1 END
    SET @n = dbo.fn_str_list_count(@strMobileSerialNos)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @item = dbo.fn_str_list_item(@strMobileSerialNos, @i)
        IF NOT EXISTS (SELECT * FROM tbl_gen_warranty w INNER JOIN tbl_mst_stock s ON s.stk_code = w.stk_code
                       WHERE w.mobile_slno = @item AND dbo.fn_str_cat_allowed(s.cat_code, @catCode) = 1
                         AND ((@blnStolen = 0 AND @sign = -1 AND w.loc_code = @strLocCode AND w.mobile_type = 'SL')
                           OR (@blnStolen = 0 AND @sign = 1 AND ISNULL(w.loc_code, '') = '')
                           OR (@blnStolen = 1 AND w.loc_code = @strLocCode AND w.mobile_type = CASE WHEN @sign = 1 THEN 'ST' ELSE 'SL' END)))
            SET @strMobileSrNoResult = @strMobileSrNoResult + CASE WHEN @strMobileSrNoResult = '' THEN '' ELSE ',' END + @item
        SET @i = @i + 1
    END
    SET @n = dbo.fn_str_list_count(@strStockCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @stk = dbo.fn_str_list_item(@strStockCodes, @i)
        SET @qty = CONVERT(int, dbo.fn_str_list_item(@strQtys, @i))
        IF NOT EXISTS (SELECT * FROM tbl_mst_stock WHERE stk_code = @stk AND dbo.fn_str_cat_allowed(cat_code, @catCode) = 1)
           OR @qty <= 0
           OR (@sign = -1 AND ISNULL((SELECT qty FROM tbl_gen_stock_on_hand WHERE loc_code = @strLocCode AND stk_code = @stk AND mobile_type = 'SL'), 0) < @qty)
        BEGIN
            SET @strStockCodesResult = @strStockCodesResult + CASE WHEN @strStockCodesResult = '' THEN '' ELSE ',' END + @stk
            SET @strQtyResult = @strQtyResult + CASE WHEN @strQtyResult = '' THEN '' ELSE ',' END + CONVERT(varchar(10), @qty)
        END
        SET @i = @i + 1
    END
    IF @strMobileSrNoResult <> '' OR @strStockCodesResult <> '' OR @blnValidateOnly = 1
        RETURN
    IF ISNULL(@strAdjustNo, '') = ''
        EXEC spr_str_next_no 'AD', @strAdjustNo OUTPUT
    IF NOT EXISTS (SELECT * FROM tbl_str_adjustment_hdr WHERE adj_no = @strAdjustNo)
        INSERT INTO tbl_str_adjustment_hdr (adj_no, trn_dt, adj_type, cat_code, remarks, loc_code, created_by)
        VALUES (@strAdjustNo, getdate(), @strAdjType,
                (SELECT MIN(s.cat_code) FROM tbl_mst_stock s WHERE s.stk_code = dbo.fn_str_list_item(@strStockCodes, 1)
                    OR s.stk_code = (SELECT w.stk_code FROM tbl_gen_warranty w WHERE w.mobile_slno = dbo.fn_str_list_item(@strMobileSerialNos, 1))),
                @strRemarks, @strLocCode, @strUserCode)
    SET @n = dbo.fn_str_list_count(@strMobileSerialNos)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @item = dbo.fn_str_list_item(@strMobileSerialNos, @i)
        SELECT @stk = w.stk_code, @model = w.model_code, @cat = s.cat_code, @type = w.mobile_type
        FROM tbl_gen_warranty w INNER JOIN tbl_mst_stock s ON s.stk_code = w.stk_code WHERE w.mobile_slno = @item
        INSERT INTO tbl_str_adjustment_det (cat_code, mobile_slno, stk_code, model_code, loc_code, qty, adj_no)
        VALUES (@cat, @item, @stk, @model, @strLocCode, @sign, @strAdjustNo)
        IF @blnStolen = 1
        BEGIN
            UPDATE tbl_gen_warranty SET mobile_type = CASE WHEN @sign = 1 THEN 'SL' ELSE 'ST' END, upd_by = @strUserCode, upd_dt = getdate()
            WHERE mobile_slno = @item
            EXEC spr_str_stock_change @strLocCode, @stk, 'SL', @sign, @strUserCode
            SET @qty = @sign * -1
            EXEC spr_str_stock_change @strLocCode, @stk, 'ST', @qty, @strUserCode
        END
        ELSE
        BEGIN
            SET @wty = dbo.fn_str_list_item(@strWtyData, @i)
            IF @sign = 1
                UPDATE tbl_gen_warranty SET loc_code = @strLocCode, mobile_type = 'SL', upd_by = @strUserCode, upd_dt = getdate(),
                    wty_start_dt = CASE WHEN @wty = '' THEN wty_start_dt ELSE getdate() END,
                    wty_end_dt = CASE WHEN @wty = '' THEN wty_end_dt ELSE DATEADD(mm, CONVERT(int, @wty), getdate()) END
                WHERE mobile_slno = @item
            ELSE
                UPDATE tbl_gen_warranty SET loc_code = NULL, upd_by = @strUserCode, upd_dt = getdate() WHERE mobile_slno = @item
            EXEC spr_str_stock_change @strLocCode, @stk, 'SL', @sign, @strUserCode
        END
        SET @i = @i + 1
    END
    SET @n = dbo.fn_str_list_count(@strStockCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @stk = dbo.fn_str_list_item(@strStockCodes, @i)
        SET @qty = CONVERT(int, dbo.fn_str_list_item(@strQtys, @i))
        SET @qty = @qty * @sign
        INSERT INTO tbl_str_adjustment_det (cat_code, mobile_slno, stk_code, model_code, loc_code, qty, adj_no)
        SELECT cat_code, NULL, stk_code, model_code, @strLocCode, @qty, @strAdjustNo FROM tbl_mst_stock WHERE stk_code = @stk
        EXEC spr_str_stock_change @strLocCode, @stk, 'SL', @qty, @strUserCode
        SET @i = @i + 1
    END
GO

CREATE PROCEDURE spr_Validate_adj_data
    @strMobileSerialNos varchar(max), @strStockCodes varchar(max), @strQtys varchar(max), @strAdjType varchar(20),
    @strLocationCode varchar(20),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(1000) OUTPUT,
    @blnError varchar(10) OUTPUT
AS
    DECLARE @no varchar(10)
    EXEC spr_str_adjust_core @strMobileSerialNos, '', @strStockCodes, @strQtys, @strAdjType, '', @strLocationCode, '', '', 0, 1,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @no OUTPUT
    SET @blnError = CASE WHEN @strMobileSrNoResult = '' AND @strStockCodesResult = '' THEN '' ELSE '1' END
GO

CREATE PROCEDURE spr_Validate_adj_data_stolen
    @strMobileSerialNos varchar(max), @strStockCodes varchar(max), @strQtys varchar(max), @strAdjType varchar(20),
    @strLocationCode varchar(20),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(1000) OUTPUT,
    @blnError varchar(10) OUTPUT
AS
    DECLARE @no varchar(10)
    EXEC spr_str_adjust_core @strMobileSerialNos, '', @strStockCodes, @strQtys, @strAdjType, '', @strLocationCode, '', '', 1, 1,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @no OUTPUT
    SET @blnError = CASE WHEN @strMobileSrNoResult = '' AND @strStockCodesResult = '' THEN '' ELSE '1' END
GO

-- Preview of the phones of an adjustment, with the warranty months given for each
CREATE PROCEDURE spr_Get_adj_mobile_data
    @strMobileData varchar(max),
    @strWarrantyData varchar(max),
    @catCode varchar(4000)
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @lines TABLE (line_no int, mobile_slno varchar(30), warranty varchar(10))
    SET @n = dbo.fn_str_list_count(@strMobileData)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        INSERT INTO @lines (line_no, mobile_slno, warranty)
        VALUES (@i, dbo.fn_str_list_item(@strMobileData, @i), dbo.fn_str_list_item(@strWarrantyData, @i))
        SET @i = @i + 1
    END
    SELECT w.mobile_slno, w.stk_code, s.stk_desc, w.model_code, w.mobile_type, w.loc_code, l.warranty
    FROM @lines l INNER JOIN tbl_gen_warranty w ON w.mobile_slno = l.mobile_slno
    INNER JOIN tbl_mst_stock s ON s.stk_code = w.stk_code
    WHERE dbo.fn_str_cat_allowed(s.cat_code, @catCode) = 1
    ORDER BY l.line_no
GO

CREATE PROCEDURE spr_Generate_AdjustmentNo
    @strMobileSerialNos varchar(max), @strWtyData varchar(max), @strStockCodes varchar(max), @strQtys varchar(max),
    @strAdjType varchar(20), @strRemarks varchar(500), @strLocCode varchar(20), @strUserCode varchar(20),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(4000) OUTPUT,
    @strAdjustNo varchar(10) OUTPUT
AS
    SET @strAdjustNo = ''
    EXEC spr_str_adjust_core @strMobileSerialNos, @strWtyData, @strStockCodes, @strQtys, @strAdjType, @strRemarks, @strLocCode, @strUserCode, '', 0, 0,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @strAdjustNo OUTPUT
GO

CREATE PROCEDURE spr_Generate_AdjustmentNo_stolen
    @strMobileSerialNos varchar(max), @strWtyData varchar(max), @strStockCodes varchar(max), @strQtys varchar(max),
    @strAdjType varchar(20), @strRemarks varchar(500), @strLocCode varchar(20), @strUserCode varchar(20),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT, @strQtyResult varchar(4000) OUTPUT,
    @strAdjustNo varchar(10) OUTPUT
AS
    SET @strAdjustNo = ''
    EXEC spr_str_adjust_core @strMobileSerialNos, @strWtyData, @strStockCodes, @strQtys, @strAdjType, @strRemarks, @strLocCode, @strUserCode, '', 1, 0,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strQtyResult OUTPUT, @strAdjustNo OUTPUT
GO

-- Receipt lines into @strReceiptNo ('' numbers a new receipt): serials with their stock codes
-- (new rows of tbl_gen_warranty of @mobile_type; a used phone already known is taken back),
-- stock lines with quantities. Nothing is checked here; the callers check first.
CREATE PROCEDURE spr_str_receipt_core
    @strMobileSerialNos varchar(max),
    @strSerialStockCodes varchar(max),
    @strStockCodes varchar(max),
    @strQtys varchar(max),
    @mobile_type varchar(2),
    @strRemarks varchar(500),
    @strLocCode varchar(20),
    @strUserCode varchar(20),
    @customs_info int,
    @strReceiptNo varchar(10) OUTPUT
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @item varchar(500)
    DECLARE @stk varchar(35)
    DECLARE @qty int
    DECLARE @line int
    IF ISNULL(@strReceiptNo, '') = ''
        EXEC spr_str_next_no 'RC', @strReceiptNo OUTPUT
    IF NOT EXISTS (SELECT * FROM tbl_str_receipt_hdr WHERE rec_no = @strReceiptNo)
        INSERT INTO tbl_str_receipt_hdr (rec_no, trn_dt, loc_code, remarks, user_code)
        VALUES (@strReceiptNo, getdate(), @strLocCode, @strRemarks, @strUserCode)
    SELECT @line = ISNULL(MAX(line_no), 0) FROM tbl_str_receipt_det WHERE rec_no = @strReceiptNo
    SET @n = dbo.fn_str_list_count(@strMobileSerialNos)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @item = dbo.fn_str_list_item(@strMobileSerialNos, @i)
        SET @stk = dbo.fn_str_list_item(@strSerialStockCodes, @i)
        IF @stk = ''
            SET @stk = dbo.fn_str_list_item(@strSerialStockCodes, 1)
        SET @line = @line + 1
        INSERT INTO tbl_str_receipt_det (rec_no, stk_code, mobile_slno, line_no, qty) VALUES (@strReceiptNo, @stk, @item, @line, 1)
        UPDATE tbl_gen_warranty SET loc_code = @strLocCode, mobile_type = @mobile_type, stk_code = @stk, customs_info = @customs_info,
            upd_by = @strUserCode, upd_dt = getdate()
        WHERE mobile_slno = @item
        IF @@ROWCOUNT = 0
            INSERT INTO tbl_gen_warranty (mobile_slno, stk_code, model_code, loc_code, mobile_type, customs_info, void_wty, upd_by)
            SELECT @item, stk_code, model_code, @strLocCode, @mobile_type, @customs_info, 'N', @strUserCode FROM tbl_mst_stock WHERE stk_code = @stk
        EXEC spr_str_stock_change @strLocCode, @stk, @mobile_type, 1, @strUserCode
        SET @i = @i + 1
    END
    SET @n = dbo.fn_str_list_count(@strStockCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @stk = dbo.fn_str_list_item(@strStockCodes, @i)
        SET @qty = CONVERT(int, dbo.fn_str_list_item(@strQtys, @i))
        SET @line = @line + 1
        INSERT INTO tbl_str_receipt_det (rec_no, stk_code, mobile_slno, line_no, qty) VALUES (@strReceiptNo, @stk, NULL, @line, @qty)
        EXEC spr_str_stock_change @strLocCode, @stk, 'SL', @qty, @strUserCode
        SET @i = @i + 1
    END
GO

-- Stock codes that cannot be received (unknown, inactive or of a category not allowed), comma-separated
CREATE PROCEDURE spr_Validate_acc_receipt_data
    @strStockCodes varchar(max),
    @catCode varchar(4000),
    @strStockCodesResult varchar(6000) OUTPUT
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @stk varchar(35)
    SET @strStockCodesResult = ''
    SET @n = dbo.fn_str_list_count(@strStockCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @stk = dbo.fn_str_list_item(@strStockCodes, @i)
        IF NOT EXISTS (SELECT * FROM tbl_mst_stock WHERE stk_code = @stk AND active = 'Y' AND dbo.fn_str_cat_allowed(cat_code, @catCode) = 1)
            SET @strStockCodesResult = @strStockCodesResult + CASE WHEN @strStockCodesResult = '' THEN '' ELSE ',' END + @stk
        SET @i = @i + 1
    END
GO

-- Receipt of accessories and spares; no number when a code cannot be received
CREATE PROCEDURE spr_Generate_acc_receipt
    @strStockCodes varchar(max),
    @strQtys varchar(max),
    @strRemarks varchar(500),
    @strLocCode varchar(20),
    @strUserCode varchar(20),
    @strReceiptNo varchar(10) OUTPUT
AS
    DECLARE @bad varchar(6000)
    SET @strReceiptNo = ''
    EXEC spr_Validate_acc_receipt_data @strStockCodes, '', @bad OUTPUT
    IF @bad <> '' OR dbo.fn_str_list_count(@strStockCodes) = 0
        RETURN
    EXEC spr_str_receipt_core '', '', @strStockCodes, @strQtys, 'SL', @strRemarks, @strLocCode, @strUserCode, NULL, @strReceiptNo OUTPUT
GO

-- The same where some lines are spare parts with serials (@strSerials, one per line, '' for none):
-- each serial is recorded in tbl_gen_warranty at the location
CREATE PROCEDURE spr_Generate_acc_receipt_with_serials
    @strStockCodes varchar(max),
    @strQtys varchar(max),
    @strRemarks varchar(500),
    @strLocCode varchar(20),
    @strUserCode varchar(20),
    @strSerials varchar(max),
    @strReceiptNo varchar(10) OUTPUT
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @serial varchar(100)
    EXEC spr_Generate_acc_receipt @strStockCodes, @strQtys, @strRemarks, @strLocCode, @strUserCode, @strReceiptNo OUTPUT
    IF @strReceiptNo = ''
        RETURN
    SET @n = dbo.fn_str_list_count(@strStockCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @serial = dbo.fn_str_list_item(@strSerials, @i)
        IF @serial <> ''
        BEGIN
            UPDATE tbl_str_receipt_det SET mobile_slno = @serial WHERE rec_no = @strReceiptNo AND line_no = @i
            INSERT INTO tbl_gen_warranty (mobile_slno, stk_code, model_code, loc_code, mobile_type, void_wty, upd_by)
            SELECT @serial, stk_code, model_code, @strLocCode, 'SL', 'N', @strUserCode FROM tbl_mst_stock
            WHERE stk_code = dbo.fn_str_list_item(@strStockCodes, @i)
        END
        SET @i = @i + 1
    END
GO

-- Model codes that cannot be received (unknown or inactive), comma-separated
CREATE PROCEDURE spr_Validate_unit_receipt_data
    @strModelCodes varchar(max),
    @strModelCodesResult varchar(6000) OUTPUT
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @model varchar(20)
    SET @strModelCodesResult = ''
    SET @n = dbo.fn_str_list_count(@strModelCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @model = dbo.fn_str_list_item(@strModelCodes, @i)
        IF NOT EXISTS (SELECT * FROM tbl_mst_model WHERE model_code = @model AND active = 'Y')
            SET @strModelCodesResult = @strModelCodesResult + CASE WHEN @strModelCodesResult = '' THEN '' ELSE ',' END + @model
        SET @i = @i + 1
    END
GO

-- Receipt of units by model: each model is received under its model code
CREATE PROCEDURE spr_Generate_unit_receipt
    @strModelCodes varchar(max),
    @strQtys varchar(max),
    @strRemarks varchar(500),
    @strLocCode varchar(20),
    @strUserCode varchar(20),
    @strReceiptNo varchar(10) OUTPUT
AS
    DECLARE @bad varchar(6000)
    SET @strReceiptNo = ''
    EXEC spr_Validate_unit_receipt_data @strModelCodes, @bad OUTPUT
    IF @bad <> '' OR dbo.fn_str_list_count(@strModelCodes) = 0
        RETURN
    EXEC spr_str_receipt_core '', '', @strModelCodes, @strQtys, 'SL', @strRemarks, @strLocCode, @strUserCode, NULL, @strReceiptNo OUTPUT
GO

-- Checks a receipt of phones: serials already in stock somewhere or listed twice, stock codes unknown,
-- inactive or of a category not allowed; @blnError is '' when all is valid
CREATE PROCEDURE spr_Validate_mobile_receipt_data
    @strMobileSerialNos varchar(max),
    @strStockCodes varchar(max),
    @catCode varchar(4000),
    @strMobileSrNoResult varchar(4000) OUTPUT,
    @strStockCodesResult varchar(4000) OUTPUT,
    @blnError varchar(10) OUTPUT
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @item varchar(500)
    DECLARE @stk varchar(35)
    SET @strMobileSrNoResult = ''
    SET @strStockCodesResult = ''
    SET @n = dbo.fn_str_list_count(@strMobileSerialNos)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @item = dbo.fn_str_list_item(@strMobileSerialNos, @i)
        SET @stk = dbo.fn_str_list_item(@strStockCodes, @i)
        IF (@item = '' OR EXISTS (SELECT * FROM tbl_gen_warranty WHERE mobile_slno = @item)
            OR CHARINDEX(',' + @item + ',', ',' + REPLACE(@strMobileSerialNos, ' ', '') + ',') <
               CHARINDEX(',' + @item + ',', ',' + REPLACE(@strMobileSerialNos, ' ', '') + ',', CHARINDEX(',' + @item + ',', ',' + REPLACE(@strMobileSerialNos, ' ', '') + ',') + 1))
           AND CHARINDEX(',' + @item + ',', ',' + @strMobileSrNoResult + ',') = 0
            SET @strMobileSrNoResult = @strMobileSrNoResult + CASE WHEN @strMobileSrNoResult = '' THEN '' ELSE ',' END + @item
        IF NOT EXISTS (SELECT * FROM tbl_mst_stock WHERE stk_code = @stk AND active = 'Y' AND dbo.fn_str_cat_allowed(cat_code, @catCode) = 1)
           AND CHARINDEX(',' + @stk + ',', ',' + @strStockCodesResult + ',') = 0
            SET @strStockCodesResult = @strStockCodesResult + CASE WHEN @strStockCodesResult = '' THEN '' ELSE ',' END + @stk
        SET @i = @i + 1
    END
    SET @blnError = CASE WHEN @strMobileSrNoResult = '' AND @strStockCodesResult = '' THEN '' ELSE '1' END
GO

-- Receipt of new phones (serials with their stock codes); no number when the check fails
CREATE PROCEDURE spr_Generate_mobile_receipt
    @strMobileSerialNos varchar(max), @strStockCodes varchar(max), @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @catCode varchar(4000),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT,
    @strReceiptNo varchar(10) OUTPUT, @customs_info int = NULL
AS
    DECLARE @err varchar(10)
    SET @strReceiptNo = ''
    EXEC spr_Validate_mobile_receipt_data @strMobileSerialNos, @strStockCodes, @catCode, @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @err OUTPUT
    IF @err <> ''
        RETURN
    EXEC spr_str_receipt_core @strMobileSerialNos, @strStockCodes, '', '', 'SL', @strRemarks, @strLocCode, @strUserCode, @customs_info, @strReceiptNo OUTPUT
GO

-- Receipt of stolen phones: recorded as ST
CREATE PROCEDURE spr_Generate_mobile_receipt_stolen
    @strMobileSerialNos varchar(max), @strStockCodes varchar(max), @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @catCode varchar(4000),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT,
    @strReceiptNo varchar(10) OUTPUT, @customs_info int = NULL
AS
    DECLARE @err varchar(10)
    SET @strReceiptNo = ''
    EXEC spr_Validate_mobile_receipt_data @strMobileSerialNos, @strStockCodes, @catCode, @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @err OUTPUT
    IF @err <> ''
        RETURN
    EXEC spr_str_receipt_core @strMobileSerialNos, @strStockCodes, '', '', 'ST', @strRemarks, @strLocCode, @strUserCode, @customs_info, @strReceiptNo OUTPUT
GO

-- Receipt of new phones and, on a receipt of its own (@strAccReceiptNo), of their accessories
CREATE PROCEDURE spr_Generate_mobile_receipt_withAcc
    @strMobileSerialNos varchar(max), @strStockCodes varchar(max), @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @catCode varchar(4000),
    @strMobileSrNoResult varchar(4000) OUTPUT, @strStockCodesResult varchar(4000) OUTPUT,
    @strReceiptNo varchar(10) OUTPUT, @customs_info int = NULL,
    @strAccCodes varchar(max), @strAccQtys varchar(max), @strAccReceiptNo varchar(10) OUTPUT
AS
    SET @strAccReceiptNo = ''
    EXEC spr_Generate_mobile_receipt @strMobileSerialNos, @strStockCodes, @strRemarks, @strLocCode, @strUserCode, @catCode,
        @strMobileSrNoResult OUTPUT, @strStockCodesResult OUTPUT, @strReceiptNo OUTPUT, @customs_info
    IF @strReceiptNo <> '' AND ISNULL(@strAccCodes, '') <> ''
        EXEC spr_Generate_acc_receipt @strAccCodes, @strAccQtys, @strRemarks, @strLocCode, @strUserCode, @strAccReceiptNo OUTPUT
GO

-- Receipt of used phones: a serial already known (sold before) is taken back as US
CREATE PROCEDURE spr_GenerateUsedPhoneReceipt
    @strMobileSerialNos varchar(max), @strStockCodes varchar(max), @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @customs_info int = NULL, @strReceiptNo varchar(10) OUTPUT
AS
    SET @strReceiptNo = ''
    IF EXISTS (SELECT * FROM tbl_gen_warranty WHERE ISNULL(loc_code, '') <> ''
               AND CHARINDEX(',' + mobile_slno + ',', ',' + REPLACE(@strMobileSerialNos, ' ', '') + ',') > 0)
        RETURN
    EXEC spr_str_receipt_core @strMobileSerialNos, @strStockCodes, '', '', 'US', @strRemarks, @strLocCode, @strUserCode, @customs_info, @strReceiptNo OUTPUT
GO

-- Bulk documents (serial-number and stock files). A page first numbers the document
-- (spr_Generate_ReceiptNo, spr_Generate_Bulk_TrfNo, spr_Generate_Bulk_AdjNo), then sends the file in
-- parts: @strFileData is a comma-separated list of serials, or of stock lines 'stk_code|qty';
-- @intCount is how many lines the page has sent before. Checks return the number of items that
-- fail (-1 when the file does not hold @intQty serials); generations return the running line count
-- (@intCount plus the lines written), or -1 with nothing written when the check fails.

-- Splits 'stk_code|qty' items into a list of codes and a list of quantities
CREATE PROCEDURE spr_str_split_stock_file
    @strFileData varchar(max),
    @strStockCodes varchar(max) OUTPUT,
    @strQtys varchar(max) OUTPUT
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @item varchar(500)
    DECLARE @pos int
    SET @strStockCodes = ''
    SET @strQtys = ''
    SET @n = dbo.fn_str_list_count(@strFileData)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @item = dbo.fn_str_list_item(@strFileData, @i)
        SET @pos = CHARINDEX('|', @item)
        IF @pos = 0
            SET @item = @item + '|0'
        SET @pos = CHARINDEX('|', @item)
        SET @strStockCodes = @strStockCodes + CASE WHEN @i = 1 THEN '' ELSE ',' END + LTRIM(RTRIM(LEFT(@item, @pos - 1)))
        SET @strQtys = @strQtys + CASE WHEN @i = 1 THEN '' ELSE ',' END + LTRIM(RTRIM(SUBSTRING(@item, @pos + 1, 20)))
        SET @i = @i + 1
    END
GO

CREATE PROCEDURE spr_Generate_ReceiptNo
    @strLocCode varchar(20),
    @strReceiptNo varchar(10) OUTPUT
AS
    EXEC spr_str_next_no 'RC', @strReceiptNo OUTPUT
GO

CREATE PROCEDURE spr_Generate_Bulk_TrfNo
    @strLocCode varchar(20),
    @strTransferNo varchar(10) OUTPUT
AS
    EXEC spr_str_next_no 'TR', @strTransferNo OUTPUT
GO

CREATE PROCEDURE spr_Generate_Bulk_AdjNo
    @strLocCode varchar(20),
    @strAdjustNo varchar(10) OUTPUT
AS
    EXEC spr_str_next_no 'AD', @strAdjustNo OUTPUT
GO

-- Serials of one stock code to receive: new, not listed twice, the stock code allowed
CREATE PROCEDURE spr_Validate_bulkmobileSlno_data
    @strFileData varchar(max),
    @strStockCode varchar(35),
    @intQty int,
    @catCode varchar(4000) = ''
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @stocks varchar(max)
    DECLARE @r1 varchar(4000)
    DECLARE @r2 varchar(4000)
    DECLARE @err varchar(10)
    SET @n = dbo.fn_str_list_count(@strFileData)
    IF @n <> @intQty
        RETURN -1
    SET @stocks = ''
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        SET @stocks = @stocks + CASE WHEN @i = 1 THEN '' ELSE ',' END + @strStockCode
        SET @i = @i + 1
    END
    EXEC spr_Validate_mobile_receipt_data @strFileData, @stocks, @catCode, @r1 OUTPUT, @r2 OUTPUT, @err OUTPUT
    IF @r2 <> ''
        RETURN @n
    RETURN dbo.fn_str_list_count(@r1)
GO

CREATE PROCEDURE spr_str_bulk_mobile_receipt
    @strFileData varchar(max), @strStockCode varchar(35), @intQty int, @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @strReceiptNo varchar(10), @intCount int, @catCode varchar(4000), @customs_info int
AS
    DECLARE @bad int
    DECLARE @i int
    DECLARE @stocks varchar(max)
    EXEC @bad = spr_Validate_bulkmobileSlno_data @strFileData, @strStockCode, @intQty, @catCode
    IF @bad <> 0
        RETURN -1
    SET @stocks = ''
    SET @i = 1
    WHILE @i <= @intQty
    BEGIN
        SET @stocks = @stocks + CASE WHEN @i = 1 THEN '' ELSE ',' END + @strStockCode
        SET @i = @i + 1
    END
    EXEC spr_str_receipt_core @strFileData, @stocks, '', '', 'SL', @strRemarks, @strLocCode, @strUserCode, @customs_info, @strReceiptNo OUTPUT
    RETURN ISNULL(@intCount, 0) + @intQty
GO

CREATE PROCEDURE spr_Generate_bulkmobile_receipt
    @strFileData varchar(max), @strStockCode varchar(35), @intQty int, @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @strReceiptNo varchar(10), @intCount int, @catCode varchar(4000), @customs_info int = NULL
AS
    DECLARE @r int
    EXEC @r = spr_str_bulk_mobile_receipt @strFileData, @strStockCode, @intQty, @strRemarks, @strLocCode, @strUserCode, @strReceiptNo, @intCount, @catCode, @customs_info
    RETURN @r
GO

-- The same for serials the system gave (dbo.GenerateSerialNumbers)
CREATE PROCEDURE spr_Generate_bulkmobile_receipt_Auto_slno
    @strFileData varchar(max), @strStockCode varchar(35), @intQty int, @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @strReceiptNo varchar(10), @intCount int, @catCode varchar(4000), @customs_info int = NULL
AS
    DECLARE @r int
    EXEC @r = spr_str_bulk_mobile_receipt @strFileData, @strStockCode, @intQty, @strRemarks, @strLocCode, @strUserCode, @strReceiptNo, @intCount, @catCode, @customs_info
    RETURN @r
GO

-- Stock lines to receive: known, active, allowed codes with a quantity
CREATE PROCEDURE spr_Validate_bulkStock_data
    @strFileData varchar(max),
    @catCode varchar(4000) = ''
AS
    DECLARE @codes varchar(max)
    DECLARE @qtys varchar(max)
    DECLARE @bad varchar(6000)
    DECLARE @i int
    DECLARE @n int
    DECLARE @wrong int
    EXEC spr_str_split_stock_file @strFileData, @codes OUTPUT, @qtys OUTPUT
    EXEC spr_Validate_acc_receipt_data @codes, @catCode, @bad OUTPUT
    SET @wrong = dbo.fn_str_list_count(@bad)
    SET @n = dbo.fn_str_list_count(@qtys)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        IF ISNUMERIC(dbo.fn_str_list_item(@qtys, @i)) = 0 OR CONVERT(int, dbo.fn_str_list_item(@qtys, @i)) <= 0
            SET @wrong = @wrong + 1
        SET @i = @i + 1
    END
    RETURN @wrong
GO

CREATE PROCEDURE spr_Generate_bulkStock_receipt
    @strFileData varchar(max), @strRemarks varchar(500), @strLocCode varchar(20), @strUserCode varchar(20),
    @strReceiptNo varchar(10), @catCode varchar(4000), @customs_info int = NULL
AS
    DECLARE @codes varchar(max)
    DECLARE @qtys varchar(max)
    DECLARE @bad int
    EXEC @bad = spr_Validate_bulkStock_data @strFileData, @catCode
    IF @bad <> 0
        RETURN -1
    EXEC spr_str_split_stock_file @strFileData, @codes OUTPUT, @qtys OUTPUT
    EXEC spr_str_receipt_core '', '', @codes, @qtys, 'SL', @strRemarks, @strLocCode, @strUserCode, @customs_info, @strReceiptNo OUTPUT
    RETURN dbo.fn_str_list_count(@codes)
GO

-- Spare parts without serials: @intQty of one stock code
CREATE PROCEDURE spr_Generate_Spare_Receipt
    @customs_info int = NULL, @strStockCode varchar(35), @intQty int, @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @strReceiptNo varchar(10), @intCount int
AS
    DECLARE @qty varchar(10)
    IF NOT EXISTS (SELECT * FROM tbl_mst_stock WHERE stk_code = @strStockCode AND active = 'Y') OR @intQty <= 0
        RETURN -1
    SET @qty = CONVERT(varchar(10), @intQty)
    EXEC spr_str_receipt_core '', '', @strStockCode, @qty, 'SL', @strRemarks, @strLocCode, @strUserCode, @customs_info, @strReceiptNo OUTPUT
    RETURN ISNULL(@intCount, 0) + 1
GO

-- One spare part with its serial (recorded in tbl_gen_warranty at the location)
CREATE PROCEDURE spr_Generate_Spare_Receipt_with_serial
    @customs_info int = NULL, @strStockCode varchar(35), @intQty int, @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @strReceiptNo varchar(10), @intCount int, @strSerial varchar(30)
AS
    IF NOT EXISTS (SELECT * FROM tbl_mst_stock WHERE stk_code = @strStockCode AND active = 'Y')
       OR ISNULL(@strSerial, '') = '' OR EXISTS (SELECT * FROM tbl_gen_warranty WHERE mobile_slno = @strSerial)
        RETURN -1
    EXEC spr_str_receipt_core @strSerial, @strStockCode, '', '', 'SL', @strRemarks, @strLocCode, @strUserCode, @customs_info, @strReceiptNo OUTPUT
    RETURN ISNULL(@intCount, 0) + 1
GO

-- Serials of one stock code to transfer from @strLocationCode
CREATE PROCEDURE spr_Validate_bulkmobile_transfer_data
    @strFileData varchar(max), @strStockCode varchar(35), @intQty int, @strLocationCode varchar(20), @catCode varchar(4000) = ''
AS
    DECLARE @r1 varchar(4000)
    DECLARE @r2 varchar(4000)
    DECLARE @r3 varchar(4000)
    DECLARE @no varchar(10)
    IF dbo.fn_str_list_count(@strFileData) <> @intQty
        RETURN -1
    EXEC spr_str_transfer_core @strFileData, '', '', '', '', '', '', @strLocationCode, '', @strLocationCode, '', '', '', @catCode, '', @strStockCode, 1,
        @r1 OUTPUT, @r2 OUTPUT, @r3 OUTPUT, @no OUTPUT
    RETURN dbo.fn_str_list_count(@r1)
GO

-- Serials of any stock code to transfer from @strLocationCode to another location @strLocDes
CREATE PROCEDURE spr_Validate_bulkmobile_transfer_data_RAZA
    @strFileData varchar(max), @intQty int, @strLocationCode varchar(20), @strLocDes varchar(20)
AS
    DECLARE @r1 varchar(4000)
    DECLARE @r2 varchar(4000)
    DECLARE @r3 varchar(4000)
    DECLARE @no varchar(10)
    IF dbo.fn_str_list_count(@strFileData) <> @intQty OR @strLocationCode = @strLocDes
       OR NOT EXISTS (SELECT * FROM tbl_mst_location WHERE loc_code = @strLocDes)
        RETURN -1
    EXEC spr_str_transfer_core @strFileData, '', '', '', '', '', '', @strLocationCode, @strLocDes, @strLocationCode, @strLocDes, '', '', '', '', '', 1,
        @r1 OUTPUT, @r2 OUTPUT, @r3 OUTPUT, @no OUTPUT
    RETURN dbo.fn_str_list_count(@r1)
GO

-- Stock lines to transfer from @strLocationCode
CREATE PROCEDURE spr_Validate_bulkstock_transfer_data
    @strFileData varchar(max), @strLocationCode varchar(20), @catCode varchar(4000) = ''
AS
    DECLARE @codes varchar(max)
    DECLARE @qtys varchar(max)
    DECLARE @r1 varchar(4000)
    DECLARE @r2 varchar(4000)
    DECLARE @r3 varchar(4000)
    DECLARE @no varchar(10)
    EXEC spr_str_split_stock_file @strFileData, @codes OUTPUT, @qtys OUTPUT
    EXEC spr_str_transfer_core '', '', @codes, @qtys, '', '', '', @strLocationCode, '', @strLocationCode, '', '', '', @catCode, '', '', 1,
        @r1 OUTPUT, @r2 OUTPUT, @r3 OUTPUT, @no OUTPUT
    RETURN dbo.fn_str_list_count(@r2)
GO

CREATE PROCEDURE spr_Generate_bulkMobile_transferNo
    @strFileData varchar(max), @strStockCode varchar(35), @intQty int, @strMobileType varchar(2), @strIssueLocCode varchar(20),
    @strReceiveLocCode varchar(20), @strDriverCode varchar(20), @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @strTransferNo varchar(10), @intCount int, @strYearlySn varchar(20) = ''
AS
    DECLARE @r1 varchar(4000)
    DECLARE @r2 varchar(4000)
    DECLARE @r3 varchar(4000)
    IF dbo.fn_str_list_count(@strFileData) <> @intQty
        RETURN -1
    EXEC spr_str_transfer_core @strFileData, @strMobileType, '', '', '', @strRemarks, @strDriverCode, @strIssueLocCode, @strReceiveLocCode,
        @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode, '', @strYearlySn, @strStockCode, 0,
        @r1 OUTPUT, @r2 OUTPUT, @r3 OUTPUT, @strTransferNo OUTPUT
    IF @r1 <> ''
        RETURN -1
    RETURN ISNULL(@intCount, 0) + @intQty
GO

CREATE PROCEDURE spr_Generate_bulkMobile_transferNo_raza
    @strFileData varchar(max), @intQty int, @strMobileType varchar(2), @strIssueLocCode varchar(20),
    @strReceiveLocCode varchar(20), @strDriverCode varchar(20), @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @strTransferNo varchar(10), @intCount int, @strYearlySn varchar(20) = ''
AS
    DECLARE @r int
    EXEC @r = spr_Generate_bulkMobile_transferNo @strFileData, '', @intQty, @strMobileType, @strIssueLocCode, @strReceiveLocCode,
        @strDriverCode, @strRemarks, @strLocCode, @strUserCode, @strTransferNo, @intCount, @strYearlySn
    RETURN @r
GO

CREATE PROCEDURE spr_Generate_bulkStock_transferNo
    @strFileData varchar(max), @strMobileType varchar(2), @strIssueLocCode varchar(20),
    @strReceiveLocCode varchar(20), @strDriverCode varchar(20), @strRemarks varchar(500), @strLocCode varchar(20),
    @strUserCode varchar(20), @strTransferNo varchar(10), @intCount int, @strYearlySn varchar(20) = ''
AS
    DECLARE @codes varchar(max)
    DECLARE @qtys varchar(max)
    DECLARE @r1 varchar(4000)
    DECLARE @r2 varchar(4000)
    DECLARE @r3 varchar(4000)
    EXEC spr_str_split_stock_file @strFileData, @codes OUTPUT, @qtys OUTPUT
    EXEC spr_str_transfer_core '', @strMobileType, @codes, @qtys, '', @strRemarks, @strDriverCode, @strIssueLocCode, @strReceiveLocCode,
        @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode, '', @strYearlySn, '', 0,
        @r1 OUTPUT, @r2 OUTPUT, @r3 OUTPUT, @strTransferNo OUTPUT
    IF @r2 <> ''
        RETURN -1
    RETURN ISNULL(@intCount, 0) + dbo.fn_str_list_count(@codes)
GO

-- Spare parts (one stock code, @intQty) onto a transfer
CREATE PROCEDURE spr_Generate_Spare_TransferNo
    @stkCode varchar(35), @intQty int, @strIssueLocCode varchar(20), @strReceiveLocCode varchar(20), @strDriverCode varchar(20),
    @strYearlySn varchar(20), @strRemarks varchar(500), @strLocCode varchar(20), @strUserCode varchar(20),
    @strTransferNo varchar(10), @intCount int
AS
    DECLARE @qty varchar(10)
    DECLARE @r1 varchar(4000)
    DECLARE @r2 varchar(4000)
    DECLARE @r3 varchar(4000)
    SET @qty = CONVERT(varchar(10), @intQty)
    EXEC spr_str_transfer_core '', 'SL', @stkCode, @qty, '', @strRemarks, @strDriverCode, @strIssueLocCode, @strReceiveLocCode,
        @strIssueLocCode, @strReceiveLocCode, @strLocCode, @strUserCode, '', @strYearlySn, '', 0,
        @r1 OUTPUT, @r2 OUTPUT, @r3 OUTPUT, @strTransferNo OUTPUT
    IF @r2 <> ''
        RETURN -1
    RETURN ISNULL(@intCount, 0) + 1
GO

-- Serials of one stock code to adjust at @strLocationCode (I in, other out)
CREATE PROCEDURE spr_Validate_bulkmobile_adjust_data
    @strFileData varchar(max), @strStockCode varchar(35), @intQty int, @strAdjType varchar(20), @strLocationCode varchar(20),
    @catCode varchar(4000) = ''
AS
    DECLARE @r1 varchar(4000)
    DECLARE @r2 varchar(4000)
    DECLARE @r3 varchar(4000)
    DECLARE @no varchar(10)
    DECLARE @i int
    DECLARE @wrong int
    IF dbo.fn_str_list_count(@strFileData) <> @intQty
        RETURN -1
    EXEC spr_str_adjust_core @strFileData, '', '', '', @strAdjType, '', @strLocationCode, '', @catCode, 0, 1,
        @r1 OUTPUT, @r2 OUTPUT, @r3 OUTPUT, @no OUTPUT
    SET @wrong = dbo.fn_str_list_count(@r1)
    SET @i = 1
    WHILE @i <= @intQty
    BEGIN
        IF CHARINDEX(',' + dbo.fn_str_list_item(@strFileData, @i) + ',', ',' + @r1 + ',') = 0
           AND NOT EXISTS (SELECT * FROM tbl_gen_warranty WHERE mobile_slno = dbo.fn_str_list_item(@strFileData, @i) AND stk_code = @strStockCode)
            SET @wrong = @wrong + 1
        SET @i = @i + 1
    END
    RETURN @wrong
GO

-- Adjusts serials of one stock code onto @strAdjustNo; @strWty: warranty months of phones adjusted in
CREATE PROCEDURE spr_Generate_bulkMobile_AdjNo
    @strFileData varchar(max), @strStockCode varchar(35), @strWty varchar(10), @strAdjType varchar(20), @intQty int,
    @strRemarks varchar(500), @strLocCode varchar(20), @strUserCode varchar(20), @strAdjustNo varchar(10), @intCount int
AS
    DECLARE @bad int
    DECLARE @wty varchar(max)
    DECLARE @i int
    DECLARE @r1 varchar(4000)
    DECLARE @r2 varchar(4000)
    DECLARE @r3 varchar(4000)
    EXEC @bad = spr_Validate_bulkmobile_adjust_data @strFileData, @strStockCode, @intQty, @strAdjType, @strLocCode, ''
    IF @bad <> 0
        RETURN -1
    SET @wty = ''
    SET @i = 1
    WHILE @i <= @intQty
    BEGIN
        SET @wty = @wty + CASE WHEN @i = 1 THEN '' ELSE ',' END + ISNULL(@strWty, '')
        SET @i = @i + 1
    END
    EXEC spr_str_adjust_core @strFileData, @wty, '', '', @strAdjType, @strRemarks, @strLocCode, @strUserCode, '', 0, 0,
        @r1 OUTPUT, @r2 OUTPUT, @r3 OUTPUT, @strAdjustNo OUTPUT
    RETURN ISNULL(@intCount, 0) + @intQty
GO

-- A customs policy of an import; @insert_result is OK or what fails
CREATE PROCEDURE spr_insert_policy
    @policy_no varchar(30),
    @custom_cost int,
    @shipping_cost int,
    @user_code varchar(20),
    @insert_result varchar(6000) OUTPUT
AS
    IF ISNULL(@policy_no, '') = ''
    BEGIN
        SET @insert_result = 'Policy number is empty'
        RETURN
    END
    IF EXISTS (SELECT * FROM tbl_pur_policy WHERE policy_no = @policy_no)
    BEGIN
        SET @insert_result = 'Policy ' + @policy_no + ' already exists'
        RETURN
    END
    INSERT INTO tbl_pur_policy (policy_no, custom_cost, shipping_cost, created_by) VALUES (@policy_no, @custom_cost, @shipping_cost, @user_code)
    SET @insert_result = 'OK'
GO

-- An import purchase invoice (air waybill @aub_no, date day/month/year) of a policy, with its lines;
-- @transaction_result is OK or what fails (unknown policy, invoice already there, unknown stock codes)
CREATE PROCEDURE spr_insert_purchase
    @policy_no varchar(30),
    @aub_no varchar(30),
    @protection_value int,
    @aub_date varchar(30),
    @created_by varchar(20),
    @strStk_code varchar(max),
    @strQty varchar(max),
    @strUnitPrice varchar(max),
    @strFinalPrice varchar(max),
    @transaction_result varchar(6000) OUTPUT
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @bad varchar(6000)
    IF NOT EXISTS (SELECT * FROM tbl_pur_policy WHERE policy_no = @policy_no)
    BEGIN
        SET @transaction_result = 'Unknown policy ' + ISNULL(@policy_no, '')
        RETURN
    END
    IF EXISTS (SELECT * FROM tbl_pur_invoice_hdr WHERE aub_no = @aub_no)
    BEGIN
        SET @transaction_result = 'Invoice ' + @aub_no + ' already exists'
        RETURN
    END
    SET @bad = ''
    SET @n = dbo.fn_str_list_count(@strStk_code)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        IF NOT EXISTS (SELECT * FROM tbl_mst_stock WHERE stk_code = dbo.fn_str_list_item(@strStk_code, @i))
            SET @bad = @bad + CASE WHEN @bad = '' THEN '' ELSE ',' END + dbo.fn_str_list_item(@strStk_code, @i)
        SET @i = @i + 1
    END
    IF @bad <> ''
    BEGIN
        SET @transaction_result = 'Unknown stock codes: ' + @bad
        RETURN
    END
    INSERT INTO tbl_pur_invoice_hdr (aub_no, aub_date, policy_no, created_by, protection_value)
    VALUES (@aub_no, CONVERT(datetime, @aub_date, 103), @policy_no, @created_by, @protection_value)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        INSERT INTO tbl_pur_invoice_det (aub_no, line_no, stk_code, qty, unit_price, final_price)
        VALUES (@aub_no, @i, dbo.fn_str_list_item(@strStk_code, @i), CONVERT(int, dbo.fn_str_list_item(@strQty, @i)),
                CONVERT(decimal(18,3), dbo.fn_str_list_item(@strUnitPrice, @i)), CONVERT(decimal(18,3), dbo.fn_str_list_item(@strFinalPrice, @i)))
        SET @i = @i + 1
    END
    SET @transaction_result = 'OK'
GO

-- Puts transfers (@trf, comma-separated) into a new shipping box; @idBox is its number
CREATE PROCEDURE spr_str_insert_tbl_str_box
    @trn_dt varchar(30),
    @trf varchar(max),
    @notes varchar(500),
    @idBox int OUTPUT
AS
    DECLARE @i int
    DECLARE @n int
    SELECT @idBox = ISNULL(MAX(boxno), 0) + 1 FROM tbl_str_box_det
    SET @n = dbo.fn_str_list_count(@trf)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        INSERT INTO tbl_str_box_det (trfNo, boxno, notes, trn_dt) VALUES (dbo.fn_str_list_item(@trf, @i), @idBox, @notes, CONVERT(datetime, @trn_dt, 103))
        SET @i = @i + 1
    END
GO

-- Adjustment inquiry: adjustments matching every criterion given (blank = any; dates yyyy-MM-dd)
CREATE PROCEDURE spr_adj_inq_search
    @strAdjustmentNo varchar(30), @strAdjType varchar(20), @strDateFrom varchar(10), @strDateTo varchar(10),
    @strMobileSlno varchar(30), @strStockCode varchar(35), @strModelCode varchar(20), @strLocation varchar(20)
AS
    SELECT h.adj_no, h.trn_dt, h.adj_type, h.cat_code, h.loc_code, l.loc_name, h.remarks, h.created_by
    FROM tbl_str_adjustment_hdr h LEFT OUTER JOIN tbl_mst_location l ON l.loc_code = h.loc_code
    WHERE (ISNULL(@strAdjustmentNo, '') = '' OR h.adj_no = @strAdjustmentNo)
      AND (ISNULL(@strAdjType, '') = '' OR h.adj_type = @strAdjType)
      AND (ISNULL(@strLocation, '') = '' OR h.loc_code = @strLocation)
      AND h.trn_dt >= CONVERT(datetime, @strDateFrom, 120) AND h.trn_dt < DATEADD(dd, 1, CONVERT(datetime, @strDateTo, 120))
      AND EXISTS (SELECT * FROM tbl_str_adjustment_det d WHERE d.adj_no = h.adj_no
                  AND (ISNULL(@strMobileSlno, '') = '' OR d.mobile_slno = @strMobileSlno)
                  AND (ISNULL(@strStockCode, '') = '' OR d.stk_code = @strStockCode)
                  AND (ISNULL(@strModelCode, '') = '' OR d.model_code = @strModelCode))
    ORDER BY h.adj_no
GO

-- Header of an adjustment of a location; @recCount is 0 when there is none
CREATE PROCEDURE spr_Get_adj_hdr_details
    @strAdjustmentNo varchar(30), @strLocation varchar(20),
    @recCount bigint OUTPUT, @cat_code varchar(2) OUTPUT, @trn_dt varchar(10) OUTPUT, @strRemarks varchar(250) OUTPUT,
    @strAdjType char(1) OUTPUT
AS
    SELECT @recCount = COUNT(*) FROM tbl_str_adjustment_hdr WHERE adj_no = @strAdjustmentNo AND loc_code = @strLocation
    SELECT @cat_code = cat_code, @trn_dt = CONVERT(varchar(10), trn_dt, 103), @strRemarks = remarks, @strAdjType = adj_type
    FROM tbl_str_adjustment_hdr WHERE adj_no = @strAdjustmentNo AND loc_code = @strLocation
GO

-- Header of an adjustment for printing
CREATE PROCEDURE spr_adj_hdr_details
    @strAdjustmentNo varchar(30),
    @recCount bigint OUTPUT, @cat_code varchar(2) OUTPUT, @trn_dt varchar(10) OUTPUT, @strRemarks varchar(250) OUTPUT,
    @strAdjType char(1) OUTPUT, @strCreatedBy char(15) OUTPUT, @strLocCode char(50) OUTPUT
AS
    SELECT @recCount = COUNT(*) FROM tbl_str_adjustment_hdr WHERE adj_no = @strAdjustmentNo
    SELECT @cat_code = cat_code, @trn_dt = CONVERT(varchar(10), trn_dt, 103), @strRemarks = remarks, @strAdjType = adj_type,
           @strCreatedBy = created_by, @strLocCode = loc_code
    FROM tbl_str_adjustment_hdr WHERE adj_no = @strAdjustmentNo
GO

-- Lines of an adjustment of a location (of one category unless blank)
CREATE PROCEDURE spr_Get_adj_no_details
    @strAdjustmentNo varchar(30), @strLocation varchar(20), @cat_code varchar(20)
AS
    SELECT d.mobile_slno, d.stk_code, s.stk_desc, d.model_code, d.cat_code, d.qty
    FROM tbl_str_adjustment_det d LEFT OUTER JOIN tbl_mst_stock s ON s.stk_code = d.stk_code
    WHERE d.adj_no = @strAdjustmentNo AND d.loc_code = @strLocation AND (ISNULL(@cat_code, '') = '' OR d.cat_code = @cat_code)
    ORDER BY d.stk_code, d.mobile_slno
GO

-- Showroom requisitions: stock codes that cannot be asked for (unknown or inactive)
CREATE PROCEDURE spr_Validate_req_receipt_data
    @strStockCodes varchar(max),
    @strStockCodesResult varchar(6000) OUTPUT
AS
    EXEC spr_Validate_acc_receipt_data @strStockCodes, '', @strStockCodesResult OUTPUT
GO

-- The same by serial: serials that are not known
CREATE PROCEDURE spr_Validate_req_receipt_data_by_sl
    @strStockCodes varchar(max),
    @strStockCodesResult varchar(6000) OUTPUT
AS
    DECLARE @i int
    DECLARE @n int
    SET @strStockCodesResult = ''
    SET @n = dbo.fn_str_list_count(@strStockCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        IF NOT EXISTS (SELECT * FROM tbl_gen_warranty WHERE mobile_slno = dbo.fn_str_list_item(@strStockCodes, @i))
            SET @strStockCodesResult = @strStockCodesResult + CASE WHEN @strStockCodesResult = '' THEN '' ELSE ',' END + dbo.fn_str_list_item(@strStockCodes, @i)
        SET @i = @i + 1
    END
GO

-- Preview of requisition lines: stock codes, quantities and the remark of each line
CREATE PROCEDURE spr_Get_req_receipt_data
    @strStockCodes varchar(max), @strQtys varchar(max), @strRmks varchar(max)
AS
    DECLARE @i int
    DECLARE @n int
    DECLARE @lines TABLE (line_no int, stk_code varchar(35), qty int, remarks varchar(500))
    SET @n = dbo.fn_str_list_count(@strStockCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        INSERT INTO @lines (line_no, stk_code, qty, remarks)
        VALUES (@i, dbo.fn_str_list_item(@strStockCodes, @i), CONVERT(int, dbo.fn_str_list_item(@strQtys, @i)), dbo.fn_str_list_item(@strRmks, @i))
        SET @i = @i + 1
    END
    SELECT l.stk_code, s.stk_desc, l.qty, l.remarks
    FROM @lines l INNER JOIN tbl_mst_stock s ON s.stk_code = l.stk_code
    ORDER BY l.line_no
GO

-- Preview by serial: the serials, their stock and where they go
CREATE PROCEDURE spr_Get_req_receipt_dataBySl
    @strmlsn varchar(max), @strtoLoc varchar(20), @strRmks varchar(500)
AS
    SELECT w.mobile_slno, w.stk_code, s.stk_desc, w.loc_code AS from_loc_code, @strtoLoc AS to_loc_code, @strRmks AS remarks
    FROM tbl_gen_warranty w INNER JOIN tbl_mst_stock s ON s.stk_code = w.stk_code
    WHERE CHARINDEX(',' + w.mobile_slno + ',', ',' + REPLACE(@strmlsn, ' ', '') + ',') > 0
    ORDER BY w.mobile_slno
GO

-- A showroom's requisition to a store: one row of tbl_gen_requisition per line, numbered RQ;
-- no number when a stock code is unknown
CREATE PROCEDURE spr_Generate_req_receipt_by_sl
    @strStockCodes varchar(max), @strQtys varchar(max), @strRemarks varchar(max), @shwLocCode varchar(20),
    @strUserCode varchar(20), @str_loc_code varchar(20), @strSessionUser varchar(20),
    @strReceiptNo varchar(10) OUTPUT
AS
    DECLARE @bad varchar(6000)
    DECLARE @i int
    DECLARE @n int
    SET @strReceiptNo = ''
    EXEC spr_Validate_acc_receipt_data @strStockCodes, '', @bad OUTPUT
    IF @bad <> '' OR dbo.fn_str_list_count(@strStockCodes) = 0
        RETURN
    EXEC spr_str_next_no 'RQ', @strReceiptNo OUTPUT
    SET @n = dbo.fn_str_list_count(@strStockCodes)
    SET @i = 1
    WHILE @i <= @n
    BEGIN
        INSERT INTO tbl_gen_requisition (req_no, qty, req_remarks, str_remarks, stk_code, trn_dt, str_loc_code, loc_code)
        VALUES (@strReceiptNo, CONVERT(int, dbo.fn_str_list_item(@strQtys, @i)), dbo.fn_str_list_item(@strRemarks, @i), '',
                dbo.fn_str_list_item(@strStockCodes, @i), getdate(), @str_loc_code, @shwLocCode)
        SET @i = @i + 1
    END
GO

-- Stock pick list of the categories a user type may use
CREATE PROCEDURE spr_get_stockList02
    @category varchar(4000)
AS
    SELECT stk_code, stk_desc, model_code, cat_code FROM tbl_mst_stock
    WHERE active = 'Y' AND dbo.fn_str_cat_allowed(cat_code, @category) = 1
    ORDER BY stk_code
GO

-- Transfer lines of a period (dates inclusive) for a location (blank or All = any): @trfType I issued
-- from it, R received at it, anything else both; @catCode one category, a quoted list, blank or All
CREATE PROCEDURE spr_str_Transaction_Report
    @dateFrom datetime, @dateTo datetime, @locCode varchar(20), @catCode varchar(4000), @trfType varchar(10),
    @Brand varchar(20) = '', @showrooms int = 0
AS
    SELECT h.trf_no, h.trn_dt, h.yearly_sn, d.from_loc_code, lf.loc_name AS from_loc_name, d.to_loc_code, lt.loc_name AS to_loc_name,
           d.stk_code, s.stk_desc, s.model_code, s.cat_code, d.mobile_slno, d.mobile_type, d.qty
    FROM tbl_str_transfer_hdr h
    INNER JOIN tbl_str_transfer_det d ON d.trf_no = h.trf_no
    INNER JOIN tbl_mst_stock s ON s.stk_code = d.stk_code
    LEFT OUTER JOIN tbl_mst_model m ON m.model_code = s.model_code
    LEFT OUTER JOIN tbl_mst_location lf ON lf.loc_code = d.from_loc_code
    LEFT OUTER JOIN tbl_mst_location lt ON lt.loc_code = d.to_loc_code
    WHERE h.trn_dt >= @dateFrom AND h.trn_dt < DATEADD(dd, 1, @dateTo)
      AND (ISNULL(@locCode, '') IN ('', 'All')
           OR (@trfType = 'I' AND d.from_loc_code = @locCode)
           OR (@trfType = 'R' AND d.to_loc_code = @locCode)
           OR (ISNULL(@trfType, '') NOT IN ('I', 'R') AND (d.from_loc_code = @locCode OR d.to_loc_code = @locCode)))
      AND dbo.fn_str_cat_allowed(s.cat_code, @catCode) = 1
      AND (ISNULL(@Brand, '') IN ('', 'All') OR m.brand_code = @Brand)
      AND (@showrooms = 0 OR lt.loc_type = 'S' OR lf.loc_type = 'S')
    ORDER BY h.trf_no, d.line_no
GO

CREATE PROCEDURE spr_str_Transaction_Report_new
    @dateFrom datetime, @dateTo datetime, @locCode varchar(20), @catCode varchar(4000), @trfType varchar(10), @Brand varchar(20)
AS
    EXEC spr_str_Transaction_Report @dateFrom, @dateTo, @locCode, @catCode, @trfType, @Brand, 0
GO

-- The same for transfers to or from showrooms (loc_type S)
CREATE PROCEDURE spr_str_Transaction_Report_showrooms
    @dateFrom datetime, @dateTo datetime, @locCode varchar(20), @catCode varchar(4000), @trfType varchar(10)
AS
    EXEC spr_str_Transaction_Report @dateFrom, @dateTo, @locCode, @catCode, @trfType, '', 1
GO

-- Totals per stock code of the transfer lines of spr_str_Transaction_Report
CREATE PROCEDURE spr_str_Total_Report
    @dateFrom datetime, @dateTo datetime, @locCode varchar(20), @catCode varchar(4000), @trfType varchar(10)
AS
    SELECT d.stk_code, s.stk_desc, s.cat_code, SUM(d.qty) AS qty
    FROM tbl_str_transfer_hdr h
    INNER JOIN tbl_str_transfer_det d ON d.trf_no = h.trf_no
    INNER JOIN tbl_mst_stock s ON s.stk_code = d.stk_code
    WHERE h.trn_dt >= @dateFrom AND h.trn_dt < DATEADD(dd, 1, @dateTo)
      AND (ISNULL(@locCode, '') IN ('', 'All')
           OR (@trfType = 'I' AND d.from_loc_code = @locCode)
           OR (@trfType = 'R' AND d.to_loc_code = @locCode)
           OR (ISNULL(@trfType, '') NOT IN ('I', 'R') AND (d.from_loc_code = @locCode OR d.to_loc_code = @locCode)))
      AND dbo.fn_str_cat_allowed(s.cat_code, @catCode) = 1
    GROUP BY d.stk_code, s.stk_desc, s.cat_code
    ORDER BY d.stk_code
GO

-- Transfer lines of a yearly serial of a year
CREATE PROCEDURE spr_str_Transaction_Sn_Wise_Report
    @year varchar(4), @yearly_sn varchar(20), @locCode varchar(20), @catCode varchar(4000), @trfType varchar(10)
AS
    SELECT h.trf_no, h.trn_dt, h.yearly_sn, d.from_loc_code, d.to_loc_code, d.stk_code, s.stk_desc, s.cat_code, d.mobile_slno, d.qty
    FROM tbl_str_transfer_hdr h
    INNER JOIN tbl_str_transfer_det d ON d.trf_no = h.trf_no
    INNER JOIN tbl_mst_stock s ON s.stk_code = d.stk_code
    WHERE h.yearly_sn = @yearly_sn AND YEAR(h.trn_dt) = CONVERT(int, @year)
      AND (ISNULL(@locCode, '') IN ('', 'All')
           OR (@trfType = 'I' AND d.from_loc_code = @locCode)
           OR (@trfType = 'R' AND d.to_loc_code = @locCode)
           OR (ISNULL(@trfType, '') NOT IN ('I', 'R') AND (d.from_loc_code = @locCode OR d.to_loc_code = @locCode)))
      AND dbo.fn_str_cat_allowed(s.cat_code, @catCode) = 1
    ORDER BY h.trf_no, d.line_no
GO

-- Transfer lines of a model (one stock code of it unless All)
CREATE PROCEDURE spr_str_rep_model_transfer
    @dateFrom datetime, @dateTo datetime, @modelCode varchar(20), @locCode varchar(20), @trfType varchar(10),
    @catCode varchar(4000), @stkCode varchar(35)
AS
    SELECT h.trf_no, h.trn_dt, d.from_loc_code, d.to_loc_code, d.stk_code, s.stk_desc, d.mobile_slno, d.qty
    FROM tbl_str_transfer_hdr h
    INNER JOIN tbl_str_transfer_det d ON d.trf_no = h.trf_no
    INNER JOIN tbl_mst_stock s ON s.stk_code = d.stk_code
    WHERE h.trn_dt >= @dateFrom AND h.trn_dt < DATEADD(dd, 1, @dateTo)
      AND s.model_code = @modelCode AND (ISNULL(@stkCode, 'All') = 'All' OR d.stk_code = @stkCode)
      AND (ISNULL(@locCode, '') IN ('', 'All')
           OR (@trfType = 'I' AND d.from_loc_code = @locCode)
           OR (@trfType = 'R' AND d.to_loc_code = @locCode)
           OR (ISNULL(@trfType, '') NOT IN ('I', 'R') AND (d.from_loc_code = @locCode OR d.to_loc_code = @locCode)))
      AND dbo.fn_str_cat_allowed(s.cat_code, @catCode) = 1
    ORDER BY h.trf_no, d.line_no
GO

-- Receipt lines of a period (dates inclusive) at a location (blank or All = any)
CREATE PROCEDURE spr_str_Receipt_Report
    @dateFrom datetime, @dateTo datetime, @locCode varchar(20), @catCode varchar(4000)
AS
    SELECT h.rec_no, h.trn_dt, h.loc_code, d.stk_code, s.stk_desc, s.cat_code, d.mobile_slno, d.qty
    FROM tbl_str_receipt_hdr h
    INNER JOIN tbl_str_receipt_det d ON d.rec_no = h.rec_no
    INNER JOIN tbl_mst_stock s ON s.stk_code = d.stk_code
    WHERE h.trn_dt >= @dateFrom AND h.trn_dt < DATEADD(dd, 1, @dateTo)
      AND (ISNULL(@locCode, '') IN ('', 'All') OR h.loc_code = @locCode)
      AND dbo.fn_str_cat_allowed(s.cat_code, @catCode) = 1
    ORDER BY h.rec_no, d.line_no
GO

-- Quantities received per location and stock code on a day (yyyy.MM.dd)
CREATE PROCEDURE spr_str_stock_rec
    @fromDate varchar(10)
AS
    SELECT h.loc_code, d.stk_code, s.stk_desc, SUM(d.qty) AS qty
    FROM tbl_str_receipt_hdr h
    INNER JOIN tbl_str_receipt_det d ON d.rec_no = h.rec_no
    INNER JOIN tbl_mst_stock s ON s.stk_code = d.stk_code
    WHERE CONVERT(varchar(10), h.trn_dt, 102) = @fromDate
    GROUP BY h.loc_code, d.stk_code, s.stk_desc
    ORDER BY h.loc_code, d.stk_code
GO

-- Stock on hand of the main stores (active locations of loc_type G)
CREATE PROCEDURE spr_str_main_stock
AS
    SELECT l.loc_code, l.loc_name, h.stk_code, s.stk_desc, h.mobile_type, h.qty
    FROM tbl_gen_stock_on_hand h
    INNER JOIN tbl_mst_location l ON l.loc_code = h.loc_code
    INNER JOIN tbl_mst_stock s ON s.stk_code = h.stk_code
    WHERE l.loc_type = 'G' AND l.active = 'Y' AND h.qty <> 0
    ORDER BY l.loc_code, h.stk_code
GO

-- Transfer note for printing: header values on every line
CREATE PROCEDURE spr_str_Print_page
    @traNo varchar(30)
AS
    SELECT h.trf_no, h.trn_dt, h.yearly_sn, h.remarks, h.drv_code, dr.drv_name, h.issue_loc_code, li.loc_name AS issue_loc_name,
           h.receive_loc_code, lr.loc_name AS receive_loc_name, h.user_code,
           d.line_no, d.stk_code, s.stk_desc, d.mobile_slno, d.mobile_type, d.qty
    FROM tbl_str_transfer_hdr h
    INNER JOIN tbl_str_transfer_det d ON d.trf_no = h.trf_no
    LEFT OUTER JOIN tbl_mst_stock s ON s.stk_code = d.stk_code
    LEFT OUTER JOIN tbl_mst_driver dr ON dr.drv_code = h.drv_code
    LEFT OUTER JOIN tbl_mst_location li ON li.loc_code = h.issue_loc_code
    LEFT OUTER JOIN tbl_mst_location lr ON lr.loc_code = h.receive_loc_code
    WHERE h.trf_no = @traNo
    ORDER BY d.line_no
GO
