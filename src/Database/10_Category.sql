-- Category master (clsCategoryMasterHandler) and the general query runner sp_ResSelect.

-- Runs the SELECT text it is given (clsGeneralQuery, clsRoleMasterHandler and about 60 other callers)
CREATE PROCEDURE sp_ResSelect
    @strSQL nvarchar(max)
AS
    EXEC (@strSQL)
GO

CREATE PROCEDURE spr_Insert_tbl_gen_category
    @strCatgCode varchar(20),
    @strCatgDesc varchar(100),
    @strUserCode varchar(20)
AS
    INSERT INTO tbl_gen_category (cat_code, cat_desc, created_by, upd_by, upd_dt)
    VALUES (@strCatgCode, @strCatgDesc, @strUserCode, @strUserCode, getdate())
    RETURN @@ROWCOUNT
GO

CREATE PROCEDURE spr_Update_tbl_gen_category
    @strCatgCode varchar(20),
    @strCatgDesc varchar(100),
    @strUserCode varchar(20)
AS
    UPDATE tbl_gen_category
    SET cat_desc = @strCatgDesc, upd_by = @strUserCode, upd_dt = getdate()
    WHERE cat_code = @strCatgCode
    RETURN @@ROWCOUNT
GO

CREATE PROCEDURE spr_Delete_tbl_gen_category
    @strCatgCode varchar(20)
AS
    DELETE FROM tbl_gen_category WHERE cat_code = @strCatgCode
    RETURN @@ROWCOUNT
GO

-- The categories a user type may see
CREATE PROCEDURE spr_getCategoryConstraints
    @strUserType varchar(20)
AS
    SELECT cat_code FROM tbl_umt_usertype_category WHERE user_type = @strUserType ORDER BY cat_code
GO
