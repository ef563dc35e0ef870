-- Locations, customers, drivers and zones: clsLocationMasterHandler, clsCustomerMasterHandler,
-- clsDriverMasterHandler and clsZoneHandler (the rest of their work is inline SQL).
-- A user's locations are the rows of tbl_umt_location; a user's zones are the provinces of those
-- locations and the branches, clusters and regions above and below them.

-- Showroom targets (spr_Update_tbl_mst_location_target, _new and spr_Update_target_nokia)
CREATE TABLE dbo.tbl_mst_location_target (
    loc_code varchar(10) NOT NULL,
    low decimal(18,3) NULL,
    med decimal(18,3) NULL,
    high decimal(18,3) NULL,
    nokia_acc decimal(18,3) NULL,
    se decimal(18,3) NULL,
    se_acc decimal(18,3) NULL,
    samsung decimal(18,3) NULL,
    samsung_acc decimal(18,3) NULL,
    iphone decimal(18,3) NULL,
    ipad decimal(18,3) NULL,
    ipod decimal(18,3) NULL,
    apple_acc decimal(18,3) NULL,
    acer_laptop decimal(18,3) NULL,
    acer_desktop decimal(18,3) NULL,
    acer_lcd decimal(18,3) NULL,
    acer_projector decimal(18,3) NULL,
    hp_laptop decimal(18,3) NULL,
    sct_new decimal(18,3) NULL,
    sct_renew decimal(18,3) NULL,
    photo_frame decimal(18,3) NULL,
    hard_disk decimal(18,3) NULL,
    dvd_player decimal(18,3) NULL,
    headset decimal(18,3) NULL,
    wireless_speaker decimal(18,3) NULL,
    samsung_lcd decimal(18,3) NULL,
    zte_modem decimal(18,3) NULL,
    zte_router decimal(18,3) NULL,
    play_station3 decimal(18,3) NULL,
    play_station2 decimal(18,3) NULL,
    play_station_acc decimal(18,3) NULL,
    wii_consul decimal(18,3) NULL,
    wii_acc decimal(18,3) NULL,
    xbox decimal(18,3) NULL,
    xbox_acc decimal(18,3) NULL,
    recharge_cards decimal(18,3) NULL,
    internet_cards decimal(18,3) NULL,
    low_qty_acc decimal(18,3) NULL,
    low_value_acc decimal(18,3) NULL,
    target_qty_acc decimal(18,3) NULL,
    target_value_acc decimal(18,3) NULL,
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_mst_location_target PRIMARY KEY (loc_code)
)
GO

-- Targets per category and brand (spr_Update_target_Other)
ALTER TABLE tbl_mst_target ADD brand_code varchar(20) NULL
GO

ALTER TABLE tbl_mst_target ADD upd_by varchar(20) NULL
GO

-- Location master -------------------------------------------------------------------------------

CREATE PROCEDURE spr_Insert_tbl_mst_location
    @loc_code varchar(10),
    @loc_name varchar(100),
    @loc_type char(1),
    @cost_center varchar(100),
    @wksp_level int,
    @wksp_shw varchar(10),
    @allow_update_price char(1),
    @phone varchar(50),
    @addr1 varchar(100),
    @addr2 varchar(100),
    @manager varchar(20),
    @supervisor varchar(20),
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1),
    @created_by varchar(20),
    @iscala_custm_code varchar(20),
    @warehouse_code varchar(20),
    @loc_type2 char(1),
    @province_code varchar(20)
AS
    INSERT INTO tbl_mst_location (loc_code, loc_name, loc_type, cost_center, wksp_level, wksp_shw, allow_update_price,
        phone, addr1, addr2, manager, supervisor, upd_by, upd_dt, active, created_by, created_dt, iscala_custm_code,
        warehouse_code, loc_type2, province_code)
    VALUES (@loc_code, @loc_name, @loc_type, @cost_center, @wksp_level, @wksp_shw, @allow_update_price,
        @phone, @addr1, @addr2, @manager, @supervisor, @upd_by, @upd_dt, @active, @created_by, getdate(), @iscala_custm_code,
        @warehouse_code, @loc_type2, @province_code)
GO

CREATE PROCEDURE spr_Update_tbl_mst_location
    @loc_code varchar(10),
    @loc_name varchar(100),
    @loc_type char(1),
    @cost_center varchar(100),
    @wksp_level int,
    @wksp_shw varchar(10),
    @allow_update_price char(1),
    @phone varchar(50),
    @addr1 varchar(100),
    @addr2 varchar(100),
    @manager varchar(20),
    @supervisor varchar(20),
    @iscala_custm_code varchar(20),
    @warehouse_code varchar(20),
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1),
    @loc_type2 char(1),
    @province_code varchar(20)
AS
    UPDATE tbl_mst_location
    SET loc_name = @loc_name, loc_type = @loc_type, cost_center = @cost_center, wksp_level = @wksp_level,
        wksp_shw = @wksp_shw, allow_update_price = @allow_update_price, phone = @phone, addr1 = @addr1,
        addr2 = @addr2, manager = @manager, supervisor = @supervisor, iscala_custm_code = @iscala_custm_code,
        warehouse_code = @warehouse_code, upd_by = @upd_by, upd_dt = @upd_dt, active = @active,
        loc_type2 = @loc_type2, province_code = @province_code
    WHERE loc_code = @loc_code
GO

-- A location that holds stock, has users or serves showrooms as their workshop stays
CREATE PROCEDURE spr_Delete_tbl_mst_location
    @loc_code varchar(10),
    @message varchar(10) OUTPUT
AS
    IF EXISTS (SELECT loc_code FROM tbl_gen_stock_on_hand WHERE loc_code = @loc_code AND qty > 0)
        OR EXISTS (SELECT loc_code FROM tbl_umt_location WHERE loc_code = @loc_code)
        OR EXISTS (SELECT loc_code FROM tbl_mst_location WHERE wksp_shw = @loc_code AND loc_code <> @loc_code)
    BEGIN
        SET @message = 'In use'
        RETURN
    END
    DELETE FROM tbl_mst_location WHERE loc_code = @loc_code
    IF @@ROWCOUNT = 0
        SET @message = 'Not found'
    ELSE
        SET @message = 'Deleted'
GO

-- User-scoped location lists (arranged by province) ------------------------------------------------

CREATE PROCEDURE spr_get_user_locations_view
    @userCode varchar(20),
    @loc_type varchar(10),
    @loc_type2 varchar(10),
    @wksl varchar(10)
AS
    SELECT l.loc_code, l.loc_name, l.loc_type, l.loc_type2, l.province_code
    FROM tbl_mst_location l INNER JOIN tbl_umt_location u ON u.loc_code = l.loc_code
    WHERE u.user_code = @userCode AND l.active = 'Y'
        AND (ISNULL(@loc_type, '') = '' OR l.loc_type = @loc_type)
        AND (ISNULL(@loc_type2, '') = '' OR l.loc_type2 = @loc_type2)
        AND (ISNULL(@wksl, '') = '' OR CONVERT(varchar(10), l.wksp_level) = @wksl)
    ORDER BY l.province_code, l.loc_name
GO

-- @zone is a province, branch or cluster code
CREATE PROCEDURE spr_get_user_locations_zone_view
    @userCode varchar(20),
    @loc_type varchar(10),
    @loc_type2 varchar(10),
    @wksl varchar(10),
    @zone varchar(20)
AS
    SELECT l.loc_code, l.loc_name, l.loc_type, l.loc_type2, l.province_code
    FROM tbl_mst_location l INNER JOIN tbl_umt_location u ON u.loc_code = l.loc_code
    WHERE u.user_code = @userCode AND l.active = 'Y'
        AND (ISNULL(@loc_type, '') = '' OR l.loc_type = @loc_type)
        AND (ISNULL(@loc_type2, '') = '' OR l.loc_type2 = @loc_type2)
        AND (ISNULL(@wksl, '') = '' OR CONVERT(varchar(10), l.wksp_level) = @wksl)
        AND (ISNULL(@zone, '') = '' OR l.province_code = @zone
            OR l.province_code IN (SELECT p.province_code FROM tbl_mst_province p WHERE p.branch_code = @zone
                OR p.branch_code IN (SELECT b.branch_code FROM tbl_mst_branch b WHERE b.cluster_code = @zone)))
    ORDER BY l.province_code, l.loc_name
GO

CREATE PROCEDURE spr_get_user_locations_province_view
    @userCode varchar(20),
    @loc_type varchar(10),
    @loc_type2 varchar(10),
    @prov_code varchar(20)
AS
    SELECT l.loc_code, l.loc_name, l.loc_type, l.loc_type2, l.province_code
    FROM tbl_mst_location l INNER JOIN tbl_umt_location u ON u.loc_code = l.loc_code
    WHERE u.user_code = @userCode AND l.active = 'Y'
        AND (ISNULL(@loc_type, '') = '' OR l.loc_type = @loc_type)
        AND (ISNULL(@loc_type2, '') = '' OR l.loc_type2 = @loc_type2)
        AND (ISNULL(@prov_code, '') = '' OR l.province_code = @prov_code)
    ORDER BY l.province_code, l.loc_name
GO

-- The provinces of the user's locations of these types
CREATE PROCEDURE spr_get_user_province_view_type2
    @userCode varchar(20),
    @loc_type varchar(10),
    @loc_type2 varchar(10)
AS
    SELECT p.province_code, p.province_name
    FROM tbl_mst_province p
    WHERE p.province_code IN (SELECT l.province_code
        FROM tbl_mst_location l INNER JOIN tbl_umt_location u ON u.loc_code = l.loc_code
        WHERE u.user_code = @userCode AND l.active = 'Y'
            AND (ISNULL(@loc_type, '') = '' OR l.loc_type = @loc_type)
            AND (ISNULL(@loc_type2, '') = '' OR l.loc_type2 = @loc_type2))
    ORDER BY p.province_name
GO

-- Transfer locations: the user's stores (G), showrooms (S) and sales vans (loc_type2 V)
CREATE PROCEDURE spr_get_user_locations_view_GSV
    @userCode varchar(20),
    @loc_type varchar(10),
    @loc_type2 varchar(10),
    @wksl varchar(10)
AS
    SELECT l.loc_code, l.loc_name, l.loc_type, l.loc_type2, l.province_code
    FROM tbl_mst_location l INNER JOIN tbl_umt_location u ON u.loc_code = l.loc_code
    WHERE u.user_code = @userCode AND l.active = 'Y'
        AND (l.loc_type IN ('G', 'S') OR l.loc_type2 = 'V')
        AND (ISNULL(@loc_type, '') = '' OR l.loc_type = @loc_type)
        AND (ISNULL(@loc_type2, '') = '' OR l.loc_type2 = @loc_type2)
        AND (ISNULL(@wksl, '') = '' OR CONVERT(varchar(10), l.wksp_level) = @wksl)
    ORDER BY l.province_code, l.loc_name
GO

-- The main stores a location transfers to: active stores that are no other location's child
-- (tbl_Rel_Loc), the location itself left out. The list does not depend on category, brand or discard.
CREATE PROCEDURE spr_get_main_store
    @cat_code varchar(20),
    @brand_code varchar(20),
    @loc_code varchar(10),
    @discard varchar(10)
AS
    SELECT loc_code, loc_name
    FROM tbl_mst_location
    WHERE loc_type = 'G' AND active = 'Y' AND loc_code <> ISNULL(@loc_code, '')
        AND loc_code NOT IN (SELECT child FROM tbl_Rel_Loc)
    ORDER BY loc_name
GO

-- Repair charge levels: the Level ranges, for a location that exists
CREATE PROCEDURE GetLocChargeLevel
    @loc_code varchar(10)
AS
    SELECT r.description, r.range1, r.range2
    FROM tbl_mst_ranges r
    WHERE r.description LIKE 'Level%'
        AND EXISTS (SELECT loc_code FROM tbl_mst_location WHERE loc_code = @loc_code)
    ORDER BY r.description
GO

-- Targets ---------------------------------------------------------------------------------------

-- A showroom's targets: changed when it has them, added when it has none
CREATE PROCEDURE spr_Update_tbl_mst_location_target_new
    @loc_code varchar(10),
    @low decimal(18,3), @med decimal(18,3), @high decimal(18,3), @nokia_acc decimal(18,3),
    @se decimal(18,3), @se_acc decimal(18,3), @samsung decimal(18,3), @samsung_acc decimal(18,3),
    @iphone decimal(18,3), @ipad decimal(18,3), @ipod decimal(18,3), @apple_acc decimal(18,3),
    @acer_laptop decimal(18,3), @acer_desktop decimal(18,3), @acer_lcd decimal(18,3), @acer_projector decimal(18,3),
    @hp_laptop decimal(18,3), @sct_new decimal(18,3), @sct_renew decimal(18,3), @photo_frame decimal(18,3),
    @hard_disk decimal(18,3), @dvd_player decimal(18,3), @headset decimal(18,3), @wireless_speaker decimal(18,3),
    @samsung_lcd decimal(18,3), @zte_modem decimal(18,3), @zte_router decimal(18,3), @play_station3 decimal(18,3),
    @play_station2 decimal(18,3), @play_station_acc decimal(18,3), @wii_consul decimal(18,3), @wii_acc decimal(18,3),
    @xbox decimal(18,3), @xbox_acc decimal(18,3), @recharge_cards decimal(18,3), @internet_cards decimal(18,3),
    @user_code varchar(20)
AS
    UPDATE tbl_mst_location_target
    SET low = @low, med = @med, high = @high, nokia_acc = @nokia_acc, se = @se, se_acc = @se_acc,
        samsung = @samsung, samsung_acc = @samsung_acc, iphone = @iphone, ipad = @ipad, ipod = @ipod,
        apple_acc = @apple_acc, acer_laptop = @acer_laptop, acer_desktop = @acer_desktop, acer_lcd = @acer_lcd,
        acer_projector = @acer_projector, hp_laptop = @hp_laptop, sct_new = @sct_new, sct_renew = @sct_renew,
        photo_frame = @photo_frame, hard_disk = @hard_disk, dvd_player = @dvd_player, headset = @headset,
        wireless_speaker = @wireless_speaker, samsung_lcd = @samsung_lcd, zte_modem = @zte_modem,
        zte_router = @zte_router, play_station3 = @play_station3, play_station2 = @play_station2,
        play_station_acc = @play_station_acc, wii_consul = @wii_consul, wii_acc = @wii_acc, xbox = @xbox,
        xbox_acc = @xbox_acc, recharge_cards = @recharge_cards, internet_cards = @internet_cards,
        upd_by = @user_code, upd_dt = getdate()
    WHERE loc_code = @loc_code
    IF @@ROWCOUNT = 0
        INSERT INTO tbl_mst_location_target (loc_code, low, med, high, nokia_acc, se, se_acc, samsung, samsung_acc, iphone, ipad, ipod, apple_acc,
            acer_laptop, acer_desktop, acer_lcd, acer_projector, hp_laptop, sct_new, sct_renew, photo_frame,
            hard_disk, dvd_player, headset, wireless_speaker, samsung_lcd, zte_modem, zte_router, play_station3,
            play_station2, play_station_acc, wii_consul, wii_acc, xbox, xbox_acc, recharge_cards, internet_cards,
            upd_by, upd_dt)
        SELECT @loc_code, @low, @med, @high, @nokia_acc, @se, @se_acc, @samsung, @samsung_acc, @iphone, @ipad, @ipod,
            @apple_acc, @acer_laptop, @acer_desktop, @acer_lcd, @acer_projector, @hp_laptop, @sct_new, @sct_renew,
            @photo_frame, @hard_disk, @dvd_player, @headset, @wireless_speaker, @samsung_lcd, @zte_modem,
            @zte_router, @play_station3, @play_station2, @play_station_acc, @wii_consul, @wii_acc, @xbox, @xbox_acc,
            @recharge_cards, @internet_cards, @user_code, getdate()
        FROM tbl_mst_location WHERE loc_code = @loc_code
GO

-- The older page names the showroom by its name
CREATE PROCEDURE spr_Update_tbl_mst_location_target
    @loc_name varchar(100),
    @low decimal(18,3), @med decimal(18,3), @high decimal(18,3), @nokia_acc decimal(18,3),
    @se decimal(18,3), @se_acc decimal(18,3), @samsung decimal(18,3), @samsung_acc decimal(18,3),
    @iphone decimal(18,3), @ipad decimal(18,3), @ipod decimal(18,3), @apple_acc decimal(18,3),
    @acer_laptop decimal(18,3), @acer_desktop decimal(18,3), @acer_lcd decimal(18,3), @acer_projector decimal(18,3),
    @hp_laptop decimal(18,3), @sct_new decimal(18,3), @sct_renew decimal(18,3), @photo_frame decimal(18,3),
    @hard_disk decimal(18,3), @dvd_player decimal(18,3), @headset decimal(18,3), @wireless_speaker decimal(18,3),
    @samsung_lcd decimal(18,3), @zte_modem decimal(18,3), @zte_router decimal(18,3), @play_station3 decimal(18,3),
    @play_station2 decimal(18,3), @play_station_acc decimal(18,3), @wii_consul decimal(18,3), @wii_acc decimal(18,3),
    @xbox decimal(18,3), @xbox_acc decimal(18,3), @recharge_cards decimal(18,3), @internet_cards decimal(18,3)
AS
    DECLARE @loc_code varchar(10)
    SELECT @loc_code = loc_code FROM tbl_mst_location WHERE loc_name = @loc_name
    IF @loc_code IS NULL
        RETURN
    EXEC spr_Update_tbl_mst_location_target_new @loc_code, @low, @med, @high, @nokia_acc, @se, @se_acc, @samsung,
        @samsung_acc, @iphone, @ipad, @ipod, @apple_acc, @acer_laptop, @acer_desktop, @acer_lcd, @acer_projector,
        @hp_laptop, @sct_new, @sct_renew, @photo_frame, @hard_disk, @dvd_player, @headset, @wireless_speaker,
        @samsung_lcd, @zte_modem, @zte_router, @play_station3, @play_station2, @play_station_acc, @wii_consul,
        @wii_acc, @xbox, @xbox_acc, @recharge_cards, @internet_cards, NULL
GO

-- A showroom's Nokia targets and accessory thresholds
CREATE PROCEDURE spr_Update_target_nokia
    @loc_code varchar(10),
    @user_code varchar(20),
    @LowQtyAcc decimal(18,3),
    @LowValueAcc decimal(18,3),
    @low decimal(18,3),
    @med decimal(18,3),
    @high decimal(18,3),
    @TargetQtyAcc decimal(18,3),
    @TargetValueAcc decimal(18,3)
AS
    UPDATE tbl_mst_location_target
    SET low_qty_acc = @LowQtyAcc, low_value_acc = @LowValueAcc, low = @low, med = @med, high = @high,
        target_qty_acc = @TargetQtyAcc, target_value_acc = @TargetValueAcc, upd_by = @user_code, upd_dt = getdate()
    WHERE loc_code = @loc_code
    IF @@ROWCOUNT = 0
        INSERT INTO tbl_mst_location_target (loc_code, low_qty_acc, low_value_acc, low, med, high, target_qty_acc,
            target_value_acc, upd_by, upd_dt)
        SELECT @loc_code, @LowQtyAcc, @LowValueAcc, @low, @med, @high, @TargetQtyAcc, @TargetValueAcc, @user_code, getdate()
        FROM tbl_mst_location WHERE loc_code = @loc_code
GO

-- A location's target for one category and brand
CREATE PROCEDURE spr_Update_target_Other
    @loc_code varchar(20),
    @cat_code varchar(20),
    @brand_code varchar(20),
    @target decimal(18,3),
    @user_code varchar(20)
AS
    UPDATE tbl_mst_target
    SET target = @target, upd_by = @user_code
    WHERE loc_code = @loc_code AND cat_code = @cat_code AND brand_code = @brand_code
    IF @@ROWCOUNT = 0
        INSERT INTO tbl_mst_target (loc_code, cat_code, brand_code, target, upd_by)
        SELECT @loc_code, @cat_code, @brand_code, @target, @user_code
        FROM tbl_mst_location WHERE loc_code = @loc_code
GO

-- Retail and wholesale customers ---------------------------------------------------------------------

-- New customer codes follow the highest one; code 1 is the cash customer (web.config cashcustomer)
CREATE PROCEDURE spr_Insert_tbl_mst_customer
    @custm_name varchar(100),
    @phone1 varchar(100),
    @ext1 int,
    @phone2 varchar(100),
    @ext2 int,
    @sex char(1),
    @dob datetime,
    @email_id varchar(100),
    @civil_id varchar(20),
    @club_nokia_id varchar(30),
    @lty_point_acrd int,
    @cat1 varchar(10),
    @cat_no1 varchar(30),
    @cat2 varchar(10),
    @cat_no2 varchar(30),
    @cat3 varchar(10),
    @cat_no3 varchar(30),
    @inv_ref varchar(30),
    @reg_dt datetime,
    @lty_rst_dt datetime,
    @last_pur_dt datetime,
    @custm_code int OUTPUT,
    @upd_by varchar(20),
    @created_by varchar(20),
    @lty_per_mult int
AS
    SELECT @custm_code = ISNULL(MAX(custm_code), 1) + 1 FROM tbl_mst_customer
    INSERT INTO tbl_mst_customer (custm_code, custm_name, phone1, ext1, phone2, ext2, sex, dob, email_id, civil_id,
        club_nokia_id, lty_point_acrd, cat1, cat_no1, cat2, cat_no2, cat3, cat_no3, inv_ref, reg_dt, lty_rst_dt,
        last_pur_dt, upd_by, upd_dt, created_by, created_dt, lty_per_mult)
    VALUES (@custm_code, @custm_name, @phone1, @ext1, @phone2, @ext2, @sex, @dob, @email_id, @civil_id,
        @club_nokia_id, @lty_point_acrd, @cat1, @cat_no1, @cat2, @cat_no2, @cat3, @cat_no3, @inv_ref, @reg_dt, @lty_rst_dt,
        @last_pur_dt, @upd_by, getdate(), @created_by, getdate(), @lty_per_mult)
GO

CREATE PROCEDURE spr_Insert_tbl_mst_customer_wholesales
    @custm_name varchar(100),
    @phone1 varchar(100),
    @ext1 int,
    @phone2 varchar(100),
    @ext2 int,
    @sex char(1),
    @dob datetime,
    @email_id varchar(100),
    @civil_id varchar(20),
    @club_nokia_id varchar(30),
    @lty_point_acrd int,
    @cat1 varchar(10),
    @cat_no1 varchar(30),
    @cat2 varchar(10),
    @cat_no2 varchar(30),
    @cat3 varchar(10),
    @cat_no3 varchar(30),
    @inv_ref varchar(30),
    @reg_dt datetime,
    @lty_rst_dt datetime,
    @last_pur_dt datetime,
    @custm_code int OUTPUT,
    @upd_by varchar(20),
    @created_by varchar(20),
    @lty_per_mult int,
    @region_code varchar(10),
    @custm_class int,
    @fax varchar(100),
    @subRegion varchar(100),
    @shopName varchar(100),
    @address varchar(500),
    @nokia_code varchar(100),
    @nokia_class varchar(100),
    @nokia_zone varchar(100),
    @nokia_city varchar(100),
    @nokia_province varchar(100)
AS
    SELECT @custm_code = ISNULL(MAX(custm_code), 1) + 1 FROM tbl_mst_customer
    INSERT INTO tbl_mst_customer (custm_code, custm_name, phone1, ext1, phone2, ext2, sex, dob, email_id, civil_id,
        club_nokia_id, lty_point_acrd, cat1, cat_no1, cat2, cat_no2, cat3, cat_no3, inv_ref, reg_dt, lty_rst_dt,
        last_pur_dt, upd_by, upd_dt, created_by, created_dt, lty_per_mult, region_code, custm_class, fax, subRegion,
        shopName, address, nokia_code, nokia_class, nokia_zone, nokia_city, nokia_province)
    VALUES (@custm_code, @custm_name, @phone1, @ext1, @phone2, @ext2, @sex, @dob, @email_id, @civil_id,
        @club_nokia_id, @lty_point_acrd, @cat1, @cat_no1, @cat2, @cat_no2, @cat3, @cat_no3, @inv_ref, @reg_dt, @lty_rst_dt,
        @last_pur_dt, @upd_by, getdate(), @created_by, getdate(), @lty_per_mult, @region_code, @custm_class, @fax, @subRegion,
        @shopName, @address, @nokia_code, @nokia_class, @nokia_zone, @nokia_city, @nokia_province)
GO

CREATE PROCEDURE spr_Update_tbl_mst_customer
    @custm_code int,
    @custm_name varchar(100),
    @phone1 varchar(100),
    @ext1 int,
    @phone2 varchar(100),
    @ext2 int,
    @sex char(1),
    @dob datetime,
    @email_id varchar(100),
    @civil_id varchar(20),
    @club_nokia_id varchar(30),
    @lty_point_acrd int,
    @cat1 varchar(10),
    @cat_no1 varchar(30),
    @cat2 varchar(10),
    @cat_no2 varchar(30),
    @cat3 varchar(10),
    @cat_no3 varchar(30),
    @inv_ref varchar(30),
    @reg_dt datetime,
    @lty_rst_dt datetime,
    @last_pur_dt datetime,
    @upd_by varchar(20),
    @lty_per_mult int
AS
    UPDATE tbl_mst_customer
    SET custm_name = @custm_name, phone1 = @phone1, ext1 = @ext1, phone2 = @phone2, ext2 = @ext2, sex = @sex,
        dob = @dob, email_id = @email_id, civil_id = @civil_id, club_nokia_id = @club_nokia_id,
        lty_point_acrd = @lty_point_acrd, cat1 = @cat1, cat_no1 = @cat_no1, cat2 = @cat2, cat_no2 = @cat_no2,
        cat3 = @cat3, cat_no3 = @cat_no3, inv_ref = @inv_ref, reg_dt = @reg_dt, lty_rst_dt = @lty_rst_dt,
        last_pur_dt = @last_pur_dt, upd_by = @upd_by, upd_dt = getdate(), lty_per_mult = @lty_per_mult
    WHERE custm_code = @custm_code
GO

CREATE PROCEDURE spr_Update_tbl_mst_customer_wholesales
    @custm_code int,
    @custm_name varchar(100),
    @phone1 varchar(100),
    @ext1 int,
    @phone2 varchar(100),
    @ext2 int,
    @sex char(1),
    @dob datetime,
    @email_id varchar(100),
    @civil_id varchar(20),
    @club_nokia_id varchar(30),
    @lty_point_acrd int,
    @cat1 varchar(10),
    @cat_no1 varchar(30),
    @cat2 varchar(10),
    @cat_no2 varchar(30),
    @cat3 varchar(10),
    @cat_no3 varchar(30),
    @inv_ref varchar(30),
    @reg_dt datetime,
    @lty_rst_dt datetime,
    @last_pur_dt datetime,
    @upd_by varchar(20),
    @lty_per_mult int,
    @region_code varchar(10),
    @custm_class int,
    @fax varchar(100),
    @address varchar(500),
    @subRegion varchar(100),
    @shopName varchar(100),
    @nokia_code varchar(100),
    @nokia_class varchar(100),
    @nokia_zone varchar(100),
    @nokia_city varchar(100),
    @nokia_province varchar(100)
AS
    UPDATE tbl_mst_customer
    SET custm_name = @custm_name, phone1 = @phone1, ext1 = @ext1, phone2 = @phone2, ext2 = @ext2, sex = @sex,
        dob = @dob, email_id = @email_id, civil_id = @civil_id, club_nokia_id = @club_nokia_id,
        lty_point_acrd = @lty_point_acrd, cat1 = @cat1, cat_no1 = @cat_no1, cat2 = @cat2, cat_no2 = @cat_no2,
        cat3 = @cat3, cat_no3 = @cat_no3, inv_ref = @inv_ref, reg_dt = @reg_dt, lty_rst_dt = @lty_rst_dt,
        last_pur_dt = @last_pur_dt, upd_by = @upd_by, upd_dt = getdate(), lty_per_mult = @lty_per_mult,
        region_code = @region_code, custm_class = @custm_class, fax = @fax, address = @address,
        subRegion = @subRegion, shopName = @shopName, nokia_code = @nokia_code, nokia_class = @nokia_class,
        nokia_zone = @nokia_zone, nokia_city = @nokia_city, nokia_province = @nokia_province
    WHERE custm_code = @custm_code
GO

CREATE PROCEDURE spr_Delete_tbl_mst_customer
    @custm_code int
AS
    DELETE FROM tbl_mst_customer WHERE custm_code = @custm_code
GO

-- At the counter: the customer with this phone gets the name given, or is added
CREATE PROCEDURE spr_Update_Insert_tbl_mst_customer
    @custm_name varchar(100),
    @phone1 varchar(100),
    @custm_code int OUTPUT,
    @reg_dt datetime,
    @created_by varchar(20),
    @lty_per_mult int
AS
    SET @custm_code = NULL
    SELECT @custm_code = MIN(custm_code) FROM tbl_mst_customer WHERE phone1 = @phone1
    IF @custm_code IS NOT NULL
        UPDATE tbl_mst_customer SET custm_name = @custm_name, upd_by = @created_by, upd_dt = getdate()
        WHERE custm_code = @custm_code
    ELSE
    BEGIN
        SELECT @custm_code = ISNULL(MAX(custm_code), 1) + 1 FROM tbl_mst_customer
        INSERT INTO tbl_mst_customer (custm_code, custm_name, phone1, reg_dt, lty_per_mult, created_by, created_dt, upd_by, upd_dt)
        VALUES (@custm_code, @custm_name, @phone1, @reg_dt, @lty_per_mult, @created_by, getdate(), @created_by, getdate())
    END
GO

-- The same with the customer's region; gives back the loyalty points the customer holds
CREATE PROCEDURE spr_Update_Insert_tbl_mst_customer_region
    @custm_name varchar(100),
    @phone1 varchar(100),
    @custm_code int OUTPUT,
    @reg_dt datetime,
    @created_by varchar(20),
    @lty_per_mult int,
    @region varchar(10),
    @lty_point_acrd int OUTPUT
AS
    SET @custm_code = NULL
    SELECT @custm_code = MIN(custm_code) FROM tbl_mst_customer WHERE phone1 = @phone1
    IF @custm_code IS NOT NULL
        UPDATE tbl_mst_customer SET custm_name = @custm_name, region_code = @region, upd_by = @created_by, upd_dt = getdate()
        WHERE custm_code = @custm_code
    ELSE
    BEGIN
        SELECT @custm_code = ISNULL(MAX(custm_code), 1) + 1 FROM tbl_mst_customer
        INSERT INTO tbl_mst_customer (custm_code, custm_name, phone1, reg_dt, lty_per_mult, region_code, created_by, created_dt, upd_by, upd_dt)
        VALUES (@custm_code, @custm_name, @phone1, @reg_dt, @lty_per_mult, @region, @created_by, getdate(), @created_by, getdate())
    END
    SELECT @lty_point_acrd = ISNULL(lty_point_acrd, 0) FROM tbl_mst_customer WHERE custm_code = @custm_code
GO

-- Discount class: a wholesale customer's purchases in the period fall in one 'customer class' range
-- of tbl_mst_ranges (range1 to range2), whose given_value is the class (tbl_mst_customer_class.clsId);
-- a customer whose purchases no range holds keeps the class it has
CREATE PROCEDURE spr_Update_tbl_mst_customer_disc_class
    @fromDate datetime,
    @toDate datetime
AS
    UPDATE tbl_mst_customer
    SET custm_class = ISNULL((SELECT MAX(CONVERT(int, r.given_value)) FROM tbl_mst_ranges r
        WHERE r.type_code = 'customer class'
            AND (SELECT ISNULL(SUM(h.total_final_price), 0) FROM tbl_sal_invoice_hdr h
                WHERE h.custm_code = tbl_mst_customer.custm_code
                    AND h.trn_dt >= @fromDate AND h.trn_dt < DATEADD(day, 1, @toDate)) BETWEEN r.range1 AND r.range2), custm_class)
    WHERE region_code IS NOT NULL
GO

CREATE PROCEDURE spr_Get_customer_disc_class
AS
    SELECT clsId, class FROM tbl_mst_customer_class ORDER BY clsId
GO

CREATE PROCEDURE spr_Get_customer_disc_class_report
AS
    SELECT c.custm_code, c.custm_name, c.shopName, r.region_name, k.class
    FROM tbl_mst_customer c
        INNER JOIN tbl_mst_region r ON r.region_code = c.region_code
        LEFT JOIN tbl_mst_customer_class k ON k.clsId = c.custm_class
    ORDER BY k.class, r.region_name, c.custm_name
GO

-- Per region of the branch: its shops and those that bought in the period (dates dd/mm/yyyy)
CREATE PROCEDURE spr_Shops_rpt
    @branchCode varchar(20),
    @fromDate varchar(20),
    @toDate varchar(20)
AS
    SELECT r.region_code, r.region_name, COUNT(c.custm_code) AS shops,
        SUM(CASE WHEN EXISTS (SELECT h.inv_no FROM tbl_sal_invoice_hdr h WHERE h.custm_code = c.custm_code
            AND h.trn_dt >= CONVERT(datetime, @fromDate, 103)
            AND h.trn_dt < DATEADD(day, 1, CONVERT(datetime, @toDate, 103))) THEN 1 ELSE 0 END) AS buying_shops
    FROM tbl_mst_region r
        INNER JOIN tbl_mst_province p ON p.province_code = r.province_code
        INNER JOIN tbl_mst_customer c ON c.region_code = r.region_code
    WHERE p.branch_code = @branchCode
    GROUP BY r.region_code, r.region_name
    ORDER BY r.region_name
GO

-- Sales of the branch's customers in the period, per customer class (dates dd/mm/yyyy)
CREATE PROCEDURE spr_branch_sales_class
    @branch varchar(20),
    @from_dt varchar(20),
    @to_dt varchar(20)
AS
    SELECT k.class, COUNT(DISTINCT h.custm_code) AS customers, SUM(h.total_final_price) AS sales
    FROM tbl_sal_invoice_hdr h
        INNER JOIN tbl_mst_customer c ON c.custm_code = h.custm_code
        INNER JOIN tbl_mst_region r ON r.region_code = c.region_code
        INNER JOIN tbl_mst_province p ON p.province_code = r.province_code
        LEFT JOIN tbl_mst_customer_class k ON k.clsId = c.custm_class
    WHERE p.branch_code = @branch
        AND h.trn_dt >= CONVERT(datetime, @from_dt, 103)
        AND h.trn_dt < DATEADD(day, 1, CONVERT(datetime, @to_dt, 103))
    GROUP BY k.class
    ORDER BY k.class
GO

-- Drivers ------------------------------------------------------------------------------------------

CREATE PROCEDURE spr_Insert_tbl_mst_driver
    @drv_code varchar(20),
    @drv_name varchar(100),
    @civil_id varchar(20),
    @Phone varchar(50),
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1),
    @created_by varchar(20)
AS
    INSERT INTO tbl_mst_driver (drv_code, drv_name, civil_id, Phone, upd_by, upd_dt, active, created_by, created_dt)
    VALUES (@drv_code, @drv_name, @civil_id, @Phone, @upd_by, @upd_dt, @active, @created_by, getdate())
GO

CREATE PROCEDURE spr_Update_tbl_mst_driver
    @drv_code varchar(20),
    @drv_name varchar(100),
    @civil_id varchar(20),
    @Phone varchar(50),
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1)
AS
    UPDATE tbl_mst_driver
    SET drv_name = @drv_name, civil_id = @civil_id, Phone = @Phone, upd_by = @upd_by, upd_dt = @upd_dt, active = @active
    WHERE drv_code = @drv_code
GO

CREATE PROCEDURE spr_Delete_tbl_mst_driver
    @drv_code varchar(20)
AS
    DELETE FROM tbl_mst_driver WHERE drv_code = @drv_code
GO

-- Zones a user reaches through the provinces of their locations -------------------------------------

CREATE PROCEDURE spr_get_clusters_List
    @userCode varchar(20)
AS
    SELECT c.cluster_code, c.cluster_name
    FROM tbl_mst_cluster c
    WHERE c.cluster_code IN (SELECT b.cluster_code FROM tbl_mst_branch b
        INNER JOIN tbl_mst_province p ON p.branch_code = b.branch_code
        INNER JOIN tbl_mst_location l ON l.province_code = p.province_code
        INNER JOIN tbl_umt_location u ON u.loc_code = l.loc_code
        WHERE u.user_code = @userCode)
    ORDER BY c.cluster_name
GO

CREATE PROCEDURE spr_get_branch_List
    @userCode varchar(20)
AS
    SELECT b.branch_code, b.branch_name
    FROM tbl_mst_branch b
    WHERE b.branch_code IN (SELECT p.branch_code FROM tbl_mst_province p
        INNER JOIN tbl_mst_location l ON l.province_code = p.province_code
        INNER JOIN tbl_umt_location u ON u.loc_code = l.loc_code
        WHERE u.user_code = @userCode)
    ORDER BY b.branch_name
GO

CREATE PROCEDURE spr_get_province_List
    @userCode varchar(20)
AS
    SELECT p.province_code, p.province_name
    FROM tbl_mst_province p
    WHERE p.province_code IN (SELECT l.province_code FROM tbl_mst_location l
        INNER JOIN tbl_umt_location u ON u.loc_code = l.loc_code
        WHERE u.user_code = @userCode)
    ORDER BY p.province_name
GO

CREATE PROCEDURE spr_get_region_List
    @userCode varchar(20)
AS
    SELECT r.region_code, r.region_name
    FROM tbl_mst_region r
    WHERE r.province_code IN (SELECT l.province_code FROM tbl_mst_location l
        INNER JOIN tbl_umt_location u ON u.loc_code = l.loc_code
        WHERE u.user_code = @userCode)
    ORDER BY r.region_name
GO

-- Sub-regions are named on the wholesale customers of the user's regions
CREATE PROCEDURE spr_get_sub_region_List
    @userCode varchar(20)
AS
    SELECT DISTINCT c.subRegion
    FROM tbl_mst_customer c INNER JOIN tbl_mst_region r ON r.region_code = c.region_code
    WHERE ISNULL(c.subRegion, '') <> ''
        AND r.province_code IN (SELECT l.province_code FROM tbl_mst_location l
            INNER JOIN tbl_umt_location u ON u.loc_code = l.loc_code
            WHERE u.user_code = @userCode)
    ORDER BY c.subRegion
GO

-- The sales reps of the user's regions
CREATE PROCEDURE spr_get_salesRep_list
    @userCode varchar(20)
AS
    SELECT s.user_code, s.user_name
    FROM tbl_mst_user s
    WHERE s.user_code IN (SELECT r.salesrep_code FROM tbl_mst_region r
        WHERE r.province_code IN (SELECT l.province_code FROM tbl_mst_location l
            INNER JOIN tbl_umt_location u ON u.loc_code = l.loc_code
            WHERE u.user_code = @userCode))
    ORDER BY s.user_name
GO
