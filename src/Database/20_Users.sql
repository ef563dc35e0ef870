-- Users, roles, menus and lookup masters: clsUserMasterHandler, clsRoleMasterHandler,
-- clsRoleFunctionalityMappingHandler, clsUserRoleMappingHandler, clsFunctionalityMasterHandler,
-- clsGroupMasterHandler and clsMessageMasterHandler (the others use inline SQL and sp_ResSelect).

-- The two settings rows clsRoleMasterHandler.InsertStartDateFordis / InsertStartDateForStudy overwrite
INSERT INTO tbl_mst_ranges (type_code, description) VALUES ('disDate', NULL)
GO

INSERT INTO tbl_mst_ranges (type_code, description) VALUES ('Interval', NULL)
GO

-- and the two InsertStartDateForBounse / InsertEndDateForBounse overwrite
INSERT INTO tbl_mst_ranges (type_code, description) VALUES ('SerCommFrom', NULL)
GO

INSERT INTO tbl_mst_ranges (type_code, description) VALUES ('SerCommTo', NULL)
GO

-- User master ---------------------------------------------------------------------------------

CREATE PROCEDURE spr_Insert_tbl_mst_user
    @user_code varchar(20),
    @user_name varchar(100),
    @user_type varchar(10),
    @loc_code varchar(10),
    @civil_id varchar(30),
    @addr1 varchar(100),
    @addr2 varchar(100),
    @phone varchar(50),
    @email_id varchar(100),
    @pwd varchar(500),
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1) = NULL,
    @created_by varchar(20),
    @created_dt datetime,
    @level int = NULL
AS
    INSERT INTO tbl_mst_user (user_code, user_name, user_type, loc_code, civil_id, addr1, addr2, phone, email_id, pwd,
        upd_by, upd_dt, active, created_by, created_dt, level)
    VALUES (@user_code, @user_name, @user_type, @loc_code, @civil_id, @addr1, @addr2, @phone, @email_id, @pwd,
        @upd_by, @upd_dt, @active, @created_by, @created_dt, @level)
GO

CREATE PROCEDURE spr_Update_tbl_mst_user
    @user_code varchar(20),
    @user_name varchar(100),
    @user_type varchar(10),
    @loc_code varchar(10),
    @civil_id varchar(30),
    @addr1 varchar(100),
    @addr2 varchar(100),
    @phone varchar(50),
    @email_id varchar(100),
    @pwd varchar(500),
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1) = NULL,
    @level int = NULL
AS
    UPDATE tbl_mst_user
    SET user_name = @user_name, user_type = @user_type, loc_code = @loc_code, civil_id = @civil_id,
        addr1 = @addr1, addr2 = @addr2, phone = @phone, email_id = @email_id, pwd = @pwd,
        upd_by = @upd_by, upd_dt = @upd_dt, active = @active, level = @level
    WHERE user_code = @user_code
GO

-- @message: 'True' when the user was deleted, 'False' when there was no such user
CREATE PROCEDURE spr_Delete_tbl_mst_user
    @user_code varchar(20),
    @message varchar(10) OUTPUT
AS
    DELETE FROM tbl_mst_user WHERE user_code = @user_code
    IF @@ROWCOUNT > 0
        SET @message = 'True'
    ELSE
        SET @message = 'False'
GO

CREATE PROCEDURE spr_Change_Password
    @user_code varchar(20),
    @pwd varchar(500),
    @upd_by varchar(20)
AS
    UPDATE tbl_mst_user
    SET pwd = @pwd, upd_by = @upd_by, upd_dt = getdate()
    WHERE user_code = @user_code
GO

-- Roles, store locations of a user, spare-part parents ---------------------------------------

CREATE PROCEDURE spr_Insert_tbl_umt_role
    @role_name varchar(100),
    @created_by varchar(20),
    @upd_by varchar(20)
AS
    INSERT INTO tbl_umt_role (role_name, created_by, created_dt, upd_by, upd_dt)
    VALUES (@role_name, @created_by, getdate(), @upd_by, getdate())
GO

CREATE PROCEDURE spr_Update_tbl_umt_role
    @role_id int,
    @role_name varchar(100),
    @upd_by varchar(20)
AS
    UPDATE tbl_umt_role
    SET role_name = @role_name, upd_by = @upd_by, upd_dt = getdate()
    WHERE role_id = @role_id
GO

-- @message: 'True' when the role was deleted; 'False' when users or functions still hold it
-- (the role is kept) or there was no such role
CREATE PROCEDURE spr_Delete_tbl_umt_role
    @role_id int,
    @message varchar(10) OUTPUT
AS
    IF EXISTS (SELECT role_id FROM tbl_umt_user_role WHERE role_id = @role_id)
        OR EXISTS (SELECT role_id FROM tbl_umt_role_functionality WHERE role_id = @role_id)
        SET @message = 'False'
    ELSE
    BEGIN
        DELETE FROM tbl_umt_role WHERE role_id = @role_id
        IF @@ROWCOUNT > 0
            SET @message = 'True'
        ELSE
            SET @message = 'False'
    END
GO

CREATE PROCEDURE spr_Insert_tbl_umt_location
    @UserCode varchar(20),
    @LocID varchar(10)
AS
    INSERT INTO tbl_umt_location (user_code, loc_code) VALUES (@UserCode, @LocID)
GO

CREATE PROCEDURE spr_Insert_tbl_mst_Parents
    @Parent varchar(35),
    @EqStkCode varchar(35)
AS
    INSERT INTO tbl_mst_Parents (stk_code, parent) VALUES (@EqStkCode, @Parent)
GO

-- Role to functionality, user to role ---------------------------------------------------------

-- @Fn_ID: the comma-separated fn_ids the role is to have in the module; they replace its
-- earlier ones there
CREATE PROCEDURE spr_Insert_tbl_umt_role_functionality
    @RoleID int,
    @Module_ID int,
    @Fn_ID varchar(8000),
    @created_by varchar(20),
    @upd_by varchar(20)
AS
    DECLARE @list varchar(8000)
    DECLARE @pos int
    DELETE FROM tbl_umt_role_functionality WHERE role_id = @RoleID AND module_id = @Module_ID
    SET @list = @Fn_ID + ','
    WHILE CHARINDEX(',', @list) > 0
    BEGIN
        SET @pos = CHARINDEX(',', @list)
        IF LTRIM(RTRIM(LEFT(@list, @pos - 1))) <> ''
            INSERT INTO tbl_umt_role_functionality (role_id, fn_id, module_id, created_by, created_dt, upd_by, upd_dt)
            VALUES (@RoleID, CAST(LTRIM(RTRIM(LEFT(@list, @pos - 1))) AS int), @Module_ID, @created_by, getdate(), @upd_by, getdate())
        SET @list = SUBSTRING(@list, @pos + 1, 8000)
    END
GO

-- @RoleID: the comma-separated role_ids the user is to have; they replace the user's earlier ones
CREATE PROCEDURE spr_Insert_tbl_umt_user_role
    @UserCode varchar(20),
    @RoleID varchar(8000),
    @created_by varchar(20),
    @upd_by varchar(20)
AS
    DECLARE @list varchar(8000)
    DECLARE @pos int
    DELETE FROM tbl_umt_user_role WHERE user_code = @UserCode
    SET @list = @RoleID + ','
    WHILE CHARINDEX(',', @list) > 0
    BEGIN
        SET @pos = CHARINDEX(',', @list)
        IF LTRIM(RTRIM(LEFT(@list, @pos - 1))) <> ''
            INSERT INTO tbl_umt_user_role (user_code, role_id, created_by, created_dt, upd_by, upd_dt)
            VALUES (@UserCode, CAST(LTRIM(RTRIM(LEFT(@list, @pos - 1))) AS int), @created_by, getdate(), @upd_by, getdate())
        SET @list = SUBSTRING(@list, @pos + 1, 8000)
    END
GO

-- Functionality (screen) master -----------------------------------------------------------------

CREATE PROCEDURE spr_Insert_tbl_umt_functionality
    @module_id int,
    @menu_id int,
    @fn_name varchar(100),
    @fn_path varchar(500),
    @order_id int,
    @created_by varchar(20),
    @upd_by varchar(20)
AS
    INSERT INTO tbl_umt_functionality (module_id, menu_id, fn_name, fn_path, order_id, created_by, created_dt, upd_by, upd_dt)
    VALUES (@module_id, @menu_id, @fn_name, @fn_path, @order_id, @created_by, getdate(), @upd_by, getdate())
GO

CREATE PROCEDURE spr_Update_tbl_umt_functionality
    @fn_id int,
    @module_id int,
    @menu_id int,
    @fn_name varchar(100),
    @fn_path varchar(500),
    @order_id int,
    @upd_by varchar(20)
AS
    UPDATE tbl_umt_functionality
    SET module_id = @module_id, menu_id = @menu_id, fn_name = @fn_name, fn_path = @fn_path,
        order_id = @order_id, upd_by = @upd_by, upd_dt = getdate()
    WHERE fn_id = @fn_id
GO

-- @message: 'True' when the function was deleted; 'False' when a role still holds it (it is
-- kept) or there was no such function
CREATE PROCEDURE spr_Delete_tbl_umt_functionality
    @fn_id int,
    @message varchar(10) OUTPUT
AS
    IF EXISTS (SELECT fn_id FROM tbl_umt_role_functionality WHERE fn_id = @fn_id)
        SET @message = 'False'
    ELSE
    BEGIN
        DELETE FROM tbl_umt_functionality WHERE fn_id = @fn_id
        IF @@ROWCOUNT > 0
            SET @message = 'True'
        ELSE
            SET @message = 'False'
    END
GO

-- Group (lookup code) master ----------------------------------------------------------------------

CREATE PROCEDURE spr_Insert_tbl_mst_group
    @gp_code_def varchar(4),
    @gp_code varchar(10),
    @gp_desc varchar(500),
    @remarks varchar(500),
    @created_by varchar(20),
    @created_dt datetime,
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1)
AS
    INSERT INTO tbl_mst_group (gp_code_def, gp_code, gp_desc, remarks, created_by, created_dt, upd_by, upd_dt, active)
    VALUES (@gp_code_def, @gp_code, @gp_desc, @remarks, @created_by, @created_dt, @upd_by, @upd_dt, @active)
GO

CREATE PROCEDURE spr_Update_tbl_mst_group
    @gp_code_def varchar(4),
    @gp_code varchar(10),
    @gp_desc varchar(500),
    @remarks varchar(500),
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1)
AS
    UPDATE tbl_mst_group
    SET gp_desc = @gp_desc, remarks = @remarks, upd_by = @upd_by, upd_dt = @upd_dt, active = @active
    WHERE gp_code_def = @gp_code_def AND gp_code = @gp_code
GO

-- Notice (message) master ---------------------------------------------------------------------------

CREATE PROCEDURE spr_Insert_tbl_gen_message
    @msg varchar(1000),
    @loc_type char(1),
    @from_dt datetime,
    @to_dt datetime,
    @created_by varchar(20),
    @created_dt datetime,
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1)
AS
    INSERT INTO tbl_gen_message (msg, loc_type, from_dt, to_dt, created_by, created_dt, upd_by, upd_dt, active)
    VALUES (@msg, @loc_type, @from_dt, @to_dt, @created_by, @created_dt, @upd_by, @upd_dt, @active)
GO

CREATE PROCEDURE spr_Update_tbl_gen_message
    @msg_id int,
    @msg varchar(1000),
    @loc_type char(1),
    @from_dt datetime,
    @to_dt datetime,
    @upd_by varchar(20),
    @upd_dt datetime,
    @active char(1)
AS
    UPDATE tbl_gen_message
    SET msg = @msg, loc_type = @loc_type, from_dt = @from_dt, to_dt = @to_dt,
        upd_by = @upd_by, upd_dt = @upd_dt, active = @active
    WHERE msg_id = @msg_id
GO

-- @message: 'True' when the notice was deleted, 'False' when there was no such notice
CREATE PROCEDURE spr_Delete_tbl_gen_message
    @msg_id int,
    @message varchar(10) OUTPUT
AS
    DELETE FROM tbl_gen_message WHERE msg_id = @msg_id
    IF @@ROWCOUNT > 0
        SET @message = 'True'
    ELSE
        SET @message = 'False'
GO
