-- Functions the inline SQL calls.

-- The next @qty automatic mobile serial numbers, comma-separated: 'AUT' and nine digits,
-- continuing after the highest such serial in tbl_gen_warranty
-- (clsStoreBulk_Trn.GetSerialNumbers: select dbo.GenerateSerialNumbers(25)).
CREATE FUNCTION dbo.GenerateSerialNumbers(@qty int)
RETURNS varchar(max)
AS
BEGIN
    DECLARE @next int
    DECLARE @i int
    DECLARE @result varchar(max)
    SELECT @next = ISNULL(MAX(CONVERT(int, SUBSTRING(mobile_slno, 4, 9))), 0) + 1
    FROM tbl_gen_warranty
    WHERE mobile_slno LIKE 'AUT%' AND LEN(mobile_slno) = 12
    SET @i = 0
    SET @result = ''
    WHILE @i < @qty
    BEGIN
        IF @i > 0
            SET @result = @result + ','
        SET @result = @result + 'AUT' + RIGHT('000000000' + CONVERT(varchar(9), @next + @i), 9)
        SET @i = @i + 1
    END
    RETURN @result
END
GO

-- The same for spare parts with serials: 'SPR' and nine digits
-- (clsStoreBulk_Trn.GetSerialNumbersSpares).
CREATE FUNCTION dbo.GenerateSerialNumbersSpares(@qty int)
RETURNS varchar(max)
AS
BEGIN
    DECLARE @next int
    DECLARE @i int
    DECLARE @result varchar(max)
    SELECT @next = ISNULL(MAX(CONVERT(int, SUBSTRING(mobile_slno, 4, 9))), 0) + 1
    FROM tbl_gen_warranty
    WHERE mobile_slno LIKE 'SPR%' AND LEN(mobile_slno) = 12
    SET @i = 0
    SET @result = ''
    WHILE @i < @qty
    BEGIN
        IF @i > 0
            SET @result = @result + ','
        SET @result = @result + 'SPR' + RIGHT('000000000' + CONVERT(varchar(9), @next + @i), 9)
        SET @i = @i + 1
    END
    RETURN @result
END
GO

-- Service commission per location and care user for invoices dated @from_dt..@to_dt (text,
-- month/day/year): invoices, their net amount, warranty-order invoices of the location, and the
-- labour value (clsUserMasterHandler.ServiceCommissionOthers2008).
CREATE FUNCTION dbo.udf_getServiceCommission(@from_dt varchar(20), @to_dt varchar(20))
RETURNS TABLE
AS
RETURN (
    SELECT h.loc_code, h.user_code AS actor,
           COUNT(h.inv_no) AS netQty,
           SUM(ISNULL(h.spare_charge_total, 0) + ISNULL(h.wksp_charge, 0) + ISNULL(h.labour_charge, 0)
               - ISNULL(h.maintenance_disc, 0) - ISNULL(h.shw_disc, 0)) AS netPrice,
           (SELECT COUNT(w.inv_no) FROM tbl_ser_invoice_hdr w
            INNER JOIN tbl_ser_order wo ON wo.ord_no = w.ord_no
            WHERE w.loc_code = h.loc_code AND wo.billing_type = 'W'
              AND w.trn_dt >= CONVERT(datetime, @from_dt) AND w.trn_dt < CONVERT(datetime, @to_dt) + 1) AS totalnetQtyW,
           SUM(ISNULL(h.labour_charge, 0)) AS commValue
    FROM tbl_ser_invoice_hdr h
    WHERE h.trn_dt >= CONVERT(datetime, @from_dt) AND h.trn_dt < CONVERT(datetime, @to_dt) + 1
    GROUP BY h.loc_code, h.user_code
)
GO
