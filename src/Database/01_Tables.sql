-- Tables of the RenleTec database, as deployed on SQL Server.
-- Every table the code names, with the columns its inline SQL, procedure parameters, readers and data classes use.

CREATE TABLE dbo.audit_tbl_gen_stock_on_hand (
    audit_changed datetime NULL,
    audit_log_type varchar(20) NULL,
    audit_stk_code varchar(35) NULL,
    audit_qty int NULL,
    audit_loc_code varchar(20) NULL,
    audit_user varchar(20) NULL
)
GO

CREATE TABLE dbo.hr_department (
    department_id int NOT NULL,
    department_head varchar(20) NULL,
    department_name varchar(100) NULL,
    CONSTRAINT PK_hr_department PRIMARY KEY (department_id)
)
GO

CREATE TABLE dbo.Srep_Temp_finalReport (
    customerClassId int NULL,
    customerName varchar(100) NULL,
    customerClassName varchar(100) NULL,
    numVisitsDone int NULL,
    factorVisitsDone decimal(18,3) NULL,
    factorVisitsAssigned decimal(18,3) NULL,
    isVisitFactorAchevied char(1) NULL,
    soldQuantity int NULL,
    minSoldAmount decimal(18,3) NULL,
    isSaleFactorAchieved char(1) NULL,
    viewer_user_code varchar(20) NULL,
    user_code varchar(20) NULL
)
GO

CREATE TABLE dbo.tbl_all_showrooms (
    Loc1 varchar(100) NULL,
    phone1 varchar(50) NULL,
    Loc2 varchar(100) NULL,
    phone2 varchar(50) NULL,
    Loc3 varchar(100) NULL,
    Phone3 varchar(50) NULL
)
GO

CREATE TABLE dbo.tbl_dolar_value (
    type char(1) NOT NULL,
    dolar_value decimal(18,3) NULL,
    CONSTRAINT PK_tbl_dolar_value PRIMARY KEY (type)
)
GO

CREATE TABLE dbo.tbl_fcc_export_transfer (
    trn_dt datetime NULL,
    stk_code varchar(35) NULL,
    loc_code_from varchar(20) NULL,
    loc_code_to varchar(20) NULL,
    qty int NULL
)
GO

CREATE TABLE dbo.tbl_fcc_export_trn_det (
    trn_no varchar(30) NOT NULL,
    line_no int NOT NULL,
    stk_code varchar(35) NULL,
    qty int NULL,
    net_value money NULL,
    CONSTRAINT PK_tbl_fcc_export_trn_det PRIMARY KEY (trn_no, line_no)
)
GO

CREATE TABLE dbo.tbl_fcc_export_trn_hdr (
    trn_no varchar(30) NOT NULL,
    trn_dt datetime NULL,
    custm_code int NULL,
    ware_code varchar(20) NULL,
    cost_center varchar(100) NULL,
    CONSTRAINT PK_tbl_fcc_export_trn_hdr PRIMARY KEY (trn_no)
)
GO

CREATE TABLE dbo.tbl_fcc_stock_import (
    stk_code varchar(35) NULL,
    data_read char(1) NULL DEFAULT 'N',
    stk_desc varchar(500) NULL,
    cat_code varchar(20) NULL,
    model_code varchar(20) NULL,
    sel_price decimal(18,3) NULL,
    created_dt datetime NULL DEFAULT getdate()
)
GO

CREATE TABLE dbo.tbl_fcc_upload (
    trn_type varchar(20) NOT NULL,
    last_imp_dt datetime NULL,
    imp_user_code varchar(20) NULL,
    last_upd_dt datetime NULL,
    user_code varchar(20) NULL,
    read_count_hdr int NULL,
    read_count_det int NULL,
    read_count_trans int NULL,
    read_count_stk int NULL,
    CONSTRAINT PK_tbl_fcc_upload PRIMARY KEY (trn_type)
)
GO

CREATE TABLE dbo.tbl_Feature_Master (
    Link_URL varchar(500) NULL,
    status int NULL,
    Feature_ID int NULL
)
GO

CREATE TABLE dbo.tbl_gen_category (
    cat_code varchar(20) NOT NULL,
    cat_desc varchar(500) NOT NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_gen_category PRIMARY KEY (cat_code)
)
GO

CREATE TABLE dbo.tbl_gen_expense (
    expense_value int NULL,
    expense_dt datetime NULL,
    loc_code varchar(20) NULL,
    reason varchar(500) NULL,
    tech_status varchar(20) NULL,
    tech_code varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate()
)
GO

CREATE TABLE dbo.tbl_gen_message (
    msg_id int IDENTITY(1,1) NOT NULL,
    msg varchar(1000) NOT NULL,
    loc_type char(1) NULL,
    from_dt datetime NULL,
    to_dt datetime NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    active char(1) NULL,
    CONSTRAINT PK_tbl_gen_message PRIMARY KEY (msg_id)
)
GO

CREATE TABLE dbo.tbl_gen_requisition (
    req_no varchar(30) NULL,
    qty int NULL,
    req_remarks varchar(500) NULL,
    str_remarks varchar(500) NULL,
    stk_code varchar(35) NULL,
    trn_dt datetime NULL,
    str_loc_code varchar(20) NULL,
    loc_code varchar(20) NULL
)
GO

CREATE TABLE dbo.tbl_gen_stock_on_hand (
    loc_code varchar(20) NOT NULL,
    stk_code varchar(35) NOT NULL,
    mobile_type varchar(2) NOT NULL,
    qty int NULL,
    qtyFullStock int NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    qtyFullModel int NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_gen_stock_on_hand PRIMARY KEY (loc_code, stk_code, mobile_type)
)
GO

CREATE TABLE dbo.tbl_gen_transaction_def (
    trn_type varchar(20) NOT NULL,
    next_no int NULL,
    CONSTRAINT PK_tbl_gen_transaction_def PRIMARY KEY (trn_type)
)
GO

CREATE TABLE dbo.tbl_gen_warranty (
    mobile_slno varchar(30) NOT NULL,
    fcc_set varchar(10) NULL,
    void_wty char(1) NULL,
    wty_start_dt datetime NULL,
    wty_end_dt datetime NULL,
    last_ser_inv_no varchar(30) NULL,
    wty_nol_start_dt datetime NULL,
    wty_nol_end_dt datetime NULL,
    stk_code varchar(35) NULL,
    loc_code varchar(20) NULL,
    mobile_type varchar(2) NULL,
    model_code varchar(20) NULL,
    customs_info int NULL,
    last_sal_inv_no varchar(30) NULL,
    last_ser_ord_no varchar(30) NULL,
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    pop datetime NULL,
    mobile_psn varchar(9) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    mobile_vfy varchar(9) NULL,
    remarks varchar(500) NULL,
    CONSTRAINT PK_tbl_gen_warranty PRIMARY KEY (mobile_slno)
)
GO

CREATE TABLE dbo.tbl_gen_warranty_history (
    mobile_slno varchar(30) NULL,
    loc_code varchar(20) NULL,
    stk_code varchar(35) NULL,
    model_code varchar(20) NULL,
    mobile_type varchar(2) NULL,
    fcc_set varchar(10) NULL,
    void_wty char(1) NULL,
    wty_start_dt datetime NULL,
    wty_end_dt datetime NULL,
    last_sal_inv_no varchar(30) NULL,
    last_ser_inv_no varchar(30) NULL,
    last_ser_ord_no varchar(30) NULL,
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    wty_nol_start_dt datetime NULL,
    wty_nol_end_dt datetime NULL,
    pop datetime NULL,
    customs_info int NULL,
    history_dt datetime NULL
)
GO

CREATE TABLE dbo.tbl_gen_warranty_log (
    log_id int IDENTITY(1,1) NOT NULL,
    mobile_slno varchar(30) NULL,
    stk_code_old varchar(35) NULL,
    stk_code_new varchar(35) NULL,
    mobile_type_old varchar(20) NULL,
    mobile_type_new varchar(20) NULL,
    loc_code varchar(20) NULL,
    wty_start_dt datetime NULL,
    wty_end_dt datetime NULL,
    log_text varchar(4000) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_gen_warranty_log PRIMARY KEY (log_id)
)
GO

CREATE TABLE dbo.tbl_General_Files (
    Link_URL varchar(500) NULL
)
GO

CREATE TABLE dbo.tbl_Group_Feature (
    Feature_ID int NULL,
    Active_YN int NULL,
    Group_ID int NULL
)
GO

CREATE TABLE dbo.tbl_help_action_type (
    action_id int NOT NULL,
    action_desc varchar(500) NULL,
    CONSTRAINT PK_tbl_help_action_type PRIMARY KEY (action_id)
)
GO

CREATE TABLE dbo.tbl_help_inventory_object (
    obj_slno varchar(30) NOT NULL,
    pur_ord_no varchar(30) NULL,
    price decimal(18,3) NULL,
    specifications varchar(500) NULL,
    name varchar(100) NULL,
    type varchar(100) NULL,
    loc_code varchar(20) NULL,
    place varchar(100) NULL,
    user_code varchar(20) NULL,
    manufacture_slno varchar(30) NULL,
    CONSTRAINT PK_tbl_help_inventory_object PRIMARY KEY (obj_slno)
)
GO

CREATE TABLE dbo.tbl_help_object_type (
    cat_id int NOT NULL,
    cat_desc varchar(500) NULL,
    CONSTRAINT PK_tbl_help_object_type PRIMARY KEY (cat_id)
)
GO

CREATE TABLE dbo.tbl_help_req_message (
    req_id int NULL,
    created_dt datetime NULL DEFAULT getdate(),
    created_by varchar(20) NULL,
    message varchar(500) NULL
)
GO

CREATE TABLE dbo.tbl_help_req_status (
    req_id int NULL,
    status int NULL,
    status_name varchar(100) NULL,
    login datetime NULL,
    user_code varchar(20) NULL,
    status_comment varchar(500) NULL,
    logout datetime NULL
)
GO

CREATE TABLE dbo.tbl_help_request (
    req_id int NOT NULL,
    creator_desc varchar(500) NULL,
    priority varchar(20) NULL,
    object_type int NULL,
    object_slno varchar(30) NULL,
    status int NULL,
    loc_code varchar(20) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    action_type int NULL,
    temp_id int NULL,
    real_start_dt datetime NULL,
    real_end_dt datetime NULL,
    assigned_user varchar(20) NULL,
    expected_start_dt datetime NULL,
    expected_end_dt datetime NULL,
    assigner_desc varchar(500) NULL,
    assigned_desc varchar(500) NULL,
    expected_consumed_time varchar(20) NULL,
    FAQ varchar(500) NULL,
    cost_center varchar(20) NULL,
    CONSTRAINT PK_tbl_help_request PRIMARY KEY (req_id)
)
GO

CREATE TABLE dbo.tbl_help_request_check_list (
    req_id int NOT NULL,
    seq_no int NOT NULL,
    checked char(1) NULL DEFAULT 'N',
    checked_by varchar(20) NULL,
    CONSTRAINT PK_tbl_help_request_check_list PRIMARY KEY (req_id, seq_no)
)
GO

CREATE TABLE dbo.tbl_help_status (
    status_id int NOT NULL,
    status varchar(100) NULL,
    CONSTRAINT PK_tbl_help_status PRIMARY KEY (status_id)
)
GO

CREATE TABLE dbo.tbl_help_task_template (
    temp_id int NOT NULL,
    temp_name varchar(100) NULL,
    CONSTRAINT PK_tbl_help_task_template PRIMARY KEY (temp_id)
)
GO

CREATE TABLE dbo.tbl_help_task_template_list (
    temp_id int NOT NULL,
    seq_no int NOT NULL,
    check_item varchar(500) NULL,
    CONSTRAINT PK_tbl_help_task_template_list PRIMARY KEY (temp_id, seq_no)
)
GO

CREATE TABLE dbo.tbl_help_tasks (
    user_code varchar(20) NULL,
    task_code int NULL,
    task_desc varchar(500) NULL
)
GO

CREATE TABLE dbo.tbl_help_white_board (
    req_id int IDENTITY(1,1) NOT NULL,
    text varchar(500) NULL,
    loc_code varchar(20) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    created_for varchar(20) NULL,
    dep varchar(20) NULL,
    task_code int NULL,
    Percentage float NULL,
    notes varchar(500) NULL,
    closed_dt datetime NULL,
    CONSTRAINT PK_tbl_help_white_board PRIMARY KEY (req_id)
)
GO

CREATE TABLE dbo.tbl_model_acc (
    stk_code varchar(35) NULL,
    model_code varchar(20) NULL
)
GO

CREATE TABLE dbo.tbl_mst_args_user (
    sahli_code varchar(20) NULL,
    bounce int NULL,
    args decimal(18,3) NULL,
    manual char(1) NULL,
    reason varchar(500) NULL,
    cs int NULL
)
GO

CREATE TABLE dbo.tbl_mst_branch (
    branch_code varchar(20) NOT NULL,
    cluster_code varchar(20) NULL,
    branch_name varchar(100) NULL,
    CONSTRAINT PK_tbl_mst_branch PRIMARY KEY (branch_code)
)
GO

CREATE TABLE dbo.tbl_mst_brand (
    brand_code varchar(20) NOT NULL,
    brand_name varchar(100) NULL,
    active char(1) NULL,
    CONSTRAINT PK_tbl_mst_brand PRIMARY KEY (brand_code)
)
GO

CREATE TABLE dbo.tbl_mst_cach (
    loc_code varchar(20) NOT NULL,
    WMgrCheck_dt datetime NOT NULL,
    WMgrNote varchar(500) NULL,
    CashMgrCheck_dt datetime NULL,
    CashNote varchar(500) NULL,
    CONSTRAINT PK_tbl_mst_cach PRIMARY KEY (loc_code, WMgrCheck_dt)
)
GO

CREATE TABLE dbo.tbl_mst_cluster (
    cluster_code varchar(20) NOT NULL,
    cluster_name varchar(100) NULL,
    CONSTRAINT PK_tbl_mst_cluster PRIMARY KEY (cluster_code)
)
GO

CREATE TABLE dbo.tbl_mst_commission_history (
    created_dt datetime NULL DEFAULT getdate(),
    sahli_code varchar(20) NULL,
    user_name varchar(100) NULL,
    net_comm decimal(18,3) NULL,
    grand_comm decimal(18,3) NULL,
    type varchar(20) NULL,
    manual char(1) NULL
)
GO

CREATE TABLE dbo.tbl_mst_customer (
    custm_code int NOT NULL,
    custm_name varchar(100) NOT NULL,
    phone1 varchar(100) NULL,
    lty_per_mult int NULL,
    ext1 int NULL,
    phone2 varchar(100) NULL,
    ext2 int NULL,
    sex char(1) NULL,
    dob datetime NULL,
    email_id varchar(100) NULL,
    civil_id varchar(20) NULL,
    club_nokia_id varchar(30) NULL,
    lty_point_acrd int NULL,
    cat1 varchar(10) NULL,
    cat_no1 varchar(30) NULL,
    cat2 varchar(10) NULL,
    cat_no2 varchar(30) NULL,
    cat3 varchar(10) NULL,
    cat_no3 varchar(30) NULL,
    inv_ref varchar(30) NULL,
    reg_dt datetime NULL,
    lty_rst_dt datetime NULL,
    last_pur_dt datetime NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    nokia_code varchar(100) NULL,
    nokia_class varchar(100) NULL,
    nokia_zone varchar(100) NULL,
    nokia_city varchar(100) NULL,
    nokia_province varchar(100) NULL,
    region_code varchar(10) NULL,
    custm_class int NULL,
    fax varchar(100) NULL,
    address varchar(500) NULL,
    subRegion varchar(100) NULL,
    shopName varchar(100) NULL,
    CONSTRAINT PK_tbl_mst_customer PRIMARY KEY (custm_code)
)
GO

CREATE TABLE dbo.tbl_mst_customer_class (
    clsId int NOT NULL,
    class varchar(100) NULL,
    CONSTRAINT PK_tbl_mst_customer_class PRIMARY KEY (clsId)
)
GO

CREATE TABLE dbo.tbl_mst_Distribution_stk_between_loc_by_Child (
    stk_code varchar(35) NULL,
    disLoc_code varchar(20) NULL,
    srcLoc_code varchar(20) NULL,
    qty int NULL
)
GO

CREATE TABLE dbo.tbl_mst_Distribution_stk_between_loc_by_Child_daily (
    stk_code varchar(35) NULL,
    disLoc_code varchar(20) NULL,
    srcLoc_code varchar(20) NULL,
    qty int NULL
)
GO

CREATE TABLE dbo.tbl_mst_dolar_history_ser (
    dolarValue decimal(18,3) NULL,
    created_dt datetime NULL DEFAULT getdate()
)
GO

CREATE TABLE dbo.tbl_mst_driver (
    drv_code varchar(20) NOT NULL,
    drv_name varchar(100) NOT NULL,
    civil_id varchar(20) NULL,
    Phone varchar(50) NULL,
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    active char(1) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_mst_driver PRIMARY KEY (drv_code)
)
GO

CREATE TABLE dbo.tbl_mst_esd_issue (
    line_no int IDENTITY(1,1) NULL,
    esd_tool_no varchar(30) NULL,
    issue_dt datetime NULL,
    remarks varchar(500) NULL,
    ret_dam_flag char(1) NULL,
    tool_type varchar(10) NULL
)
GO

CREATE TABLE dbo.tbl_mst_esd_tools (
    esd_tool_no varchar(30) NOT NULL,
    tool_type varchar(10) NOT NULL,
    esd_tool_desc varchar(500) NULL,
    model varchar(100) NULL,
    info_product varchar(100) NULL,
    remarks varchar(500) NULL,
    total_qty int NULL,
    alloc_qty int NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    damaged_qty int NULL,
    CONSTRAINT PK_tbl_mst_esd_tools PRIMARY KEY (esd_tool_no, tool_type)
)
GO

CREATE TABLE dbo.tbl_mst_functionality (
    user_code varchar(20) NULL,
    URL varchar(500) NULL
)
GO

CREATE TABLE dbo.tbl_mst_group (
    gp_code_def varchar(4) NOT NULL,
    gp_code varchar(10) NOT NULL,
    gp_desc varchar(500) NOT NULL,
    remarks varchar(500) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    active char(1) NULL,
    CONSTRAINT PK_tbl_mst_group PRIMARY KEY (gp_code_def, gp_code)
)
GO

CREATE TABLE dbo.tbl_mst_group_def (
    gp_code_def varchar(4) NOT NULL,
    gp_desc_def varchar(20) NULL,
    CONSTRAINT PK_tbl_mst_group_def PRIMARY KEY (gp_code_def)
)
GO

CREATE TABLE dbo.tbl_mst_IPLocations (
    loc_code varchar(20) NOT NULL,
    loc_ip varchar(100) NULL,
    CONSTRAINT PK_tbl_mst_IPLocations PRIMARY KEY (loc_code)
)
GO

CREATE TABLE dbo.tbl_mst_location (
    loc_code varchar(10) NOT NULL,
    loc_name varchar(100) NOT NULL,
    price_group char(1) NULL,
    loc_type char(1) NULL,
    active char(1) NULL DEFAULT 'Y',
    wksp_level int NULL,
    wksp_shw varchar(10) NULL,
    cost_center varchar(100) NULL,
    Phone varchar(50) NULL,
    addr1 varchar(100) NULL,
    addr2 varchar(100) NULL,
    manager varchar(20) NULL,
    supervisor varchar(20) NULL,
    warehouse_code varchar(20) NULL,
    iscala_custm_code varchar(20) NULL,
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    allow_update_price char(1) NULL,
    loc_type2 char(1) NULL,
    province_code varchar(20) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    int2 int NULL,
    int3 int NULL,
    int4 int NULL,
    int5 int NULL,
    int6 int NULL,
    int7 int NULL,
    int8 int NULL,
    claim int NULL,
    CONSTRAINT PK_tbl_mst_location PRIMARY KEY (loc_code)
)
GO

CREATE TABLE dbo.tbl_mst_loyalty_def (
    cat_code varchar(20) NOT NULL,
    lty_per decimal(18,3) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    active char(1) NULL,
    CONSTRAINT PK_tbl_mst_loyalty_def PRIMARY KEY (cat_code)
)
GO

CREATE TABLE dbo.tbl_mst_model (
    model_code varchar(20) NOT NULL,
    model_cross_sel char(1) NULL,
    model_desc varchar(500) NOT NULL,
    brand_code varchar(20) NULL,
    prmt_code int NULL,
    stk_code1 varchar(35) NULL,
    stk_code2 varchar(35) NULL,
    stk_code3 varchar(35) NULL,
    stk_code4 varchar(35) NULL,
    stk_code5 varchar(35) NULL,
    stk_code6 varchar(35) NULL,
    stk_code7 varchar(35) NULL,
    stk_code8 varchar(35) NULL,
    stk_code9 varchar(35) NULL,
    stk_code10 varchar(35) NULL,
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    active char(1) NULL,
    Sales_Cn char(1) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    profamily varchar(100) NULL,
    CONSTRAINT PK_tbl_mst_model PRIMARY KEY (model_code)
)
GO

CREATE TABLE dbo.tbl_mst_new_offer_hdr (
    offer_no int NOT NULL,
    offer_desc varchar(500) NULL,
    loc_type char(1) NULL,
    start_dt datetime NULL,
    end_dt datetime NULL,
    active char(1) NULL,
    offer_type varchar(20) NULL,
    item_count int NULL,
    is_gift varchar(20) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_mst_new_offer_hdr PRIMARY KEY (offer_no)
)
GO

CREATE TABLE dbo.tbl_mst_Parents (
    stk_code varchar(35) NOT NULL,
    parent varchar(35) NOT NULL,
    CONSTRAINT PK_tbl_mst_Parents PRIMARY KEY (stk_code, parent)
)
GO

CREATE TABLE dbo.tbl_mst_promotion (
    prmt_code int IDENTITY(1,1) NOT NULL,
    prmt_desc varchar(500) NOT NULL,
    valid_from_dt datetime NULL,
    valid_to_dt datetime NULL,
    upd_by varchar(20) NOT NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    active char(1) NOT NULL,
    created_by varchar(20) NOT NULL,
    created_dt datetime NOT NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_mst_promotion PRIMARY KEY (prmt_code)
)
GO

CREATE TABLE dbo.tbl_mst_province (
    province_code varchar(20) NOT NULL,
    branch_code varchar(20) NULL,
    province_name varchar(100) NULL,
    CONSTRAINT PK_tbl_mst_province PRIMARY KEY (province_code)
)
GO

CREATE TABLE dbo.tbl_mst_ranges (
    description varchar(100) NULL,
    type_code varchar(20) NULL,
    range1 decimal(18,3) NULL,
    given_value decimal(18,3) NULL,
    range2 decimal(18,3) NULL
)
GO

CREATE TABLE dbo.tbl_mst_region (
    region_code varchar(20) NOT NULL,
    region_name varchar(100) NULL,
    salesrep_code varchar(20) NULL,
    province_code varchar(20) NULL,
    CONSTRAINT PK_tbl_mst_region PRIMARY KEY (region_code)
)
GO

CREATE TABLE dbo.tbl_mst_salesmen_category (
    additional_com decimal(18,3) NULL,
    user_code varchar(20) NULL
)
GO

CREATE TABLE dbo.tbl_mst_stk_level (
    stk_code varchar(35) NOT NULL,
    level int NULL,
    CONSTRAINT PK_tbl_mst_stk_level PRIMARY KEY (stk_code)
)
GO

CREATE TABLE dbo.tbl_mst_stk_parent (
    child varchar(35) NOT NULL,
    parent varchar(35) NOT NULL,
    CONSTRAINT PK_tbl_mst_stk_parent PRIMARY KEY (child, parent)
)
GO

CREATE TABLE dbo.tbl_mst_stock (
    stk_code varchar(35) NOT NULL,
    model_code varchar(20) NULL,
    warranty_with_change char(1) NULL,
    cat_code varchar(20) NOT NULL,
    active char(1) NOT NULL DEFAULT 'Y',
    shelf_price decimal(18,3) NULL,
    stk_desc varchar(500) NOT NULL,
    sel_price decimal(18,3) NULL,
    upd_by varchar(20) NOT NULL,
    upd_dt datetime NOT NULL DEFAULT getdate(),
    source varchar(20) NULL,
    prmt_code int NULL,
    ws_price decimal(18,3) NULL,
    agent_price decimal(18,3) NULL,
    ws_price2 decimal(18,3) NULL,
    shw_price2 decimal(18,3) NULL,
    shw_price3 decimal(18,3) NULL,
    ws_price3 decimal(18,3) NULL,
    gp_price decimal(18,3) NULL,
    status_code int NULL,
    lty_per decimal(18,3) NOT NULL,
    offer char(1) NULL,
    saving decimal(18,3) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_mst_stock PRIMARY KEY (stk_code)
)
GO

CREATE TABLE dbo.tbl_mst_stock_dollar (
    stk_code varchar(35) NOT NULL,
    stk_desc varchar(500) NULL,
    model_code varchar(20) NULL,
    sel_price decimal(18,3) NULL,
    ws_price decimal(18,3) NULL,
    agent_price decimal(18,3) NULL,
    saving decimal(18,3) NULL,
    shelf_price decimal(18,3) NULL,
    shw_price2 decimal(18,3) NULL,
    shw_price3 decimal(18,3) NULL,
    ws_price2 decimal(18,3) NULL,
    ws_price3 decimal(18,3) NULL,
    CONSTRAINT PK_tbl_mst_stock_dollar PRIMARY KEY (stk_code)
)
GO

CREATE TABLE dbo.tbl_mst_target (
    min decimal(18,3) NULL,
    target decimal(18,3) NULL,
    target2 decimal(18,3) NULL,
    target3 decimal(18,3) NULL,
    ASP decimal(18,3) NULL,
    loc_code varchar(20) NULL,
    cat_code varchar(20) NULL
)
GO

CREATE TABLE dbo.tbl_mst_tool_equip_alloc (
    line_no int IDENTITY(1,1) NULL,
    equip_no varchar(30) NULL,
    equip_model_no varchar(30) NULL,
    equip_brand varchar(20) NULL,
    loc_code varchar(20) NULL,
    last_calib_dt datetime NULL,
    calib_due_dt datetime NULL,
    certf char(1) NULL,
    tool_user varchar(20) NULL,
    stk_alloc char(1) NULL,
    remarks varchar(500) NULL,
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    active char(1) NULL
)
GO

CREATE TABLE dbo.tbl_mst_tool_equip_det (
    equip_no varchar(30) NULL,
    equip_slno varchar(30) NULL,
    equip_model_no varchar(30) NULL,
    equip_brand varchar(20) NULL,
    loc_code varchar(20) NULL,
    last_calib_dt datetime NULL,
    calib_due_dt datetime NULL,
    certf char(1) NULL,
    tool_user varchar(20) NULL,
    remarks varchar(500) NULL,
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    active char(1) NULL
)
GO

CREATE TABLE dbo.tbl_mst_tool_equip_hdr (
    equip_no varchar(30) NOT NULL,
    equip_desc varchar(500) NULL,
    slno_avail char(1) NULL,
    stk_total int NULL,
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_mst_tool_equip_hdr PRIMARY KEY (equip_no)
)
GO

CREATE TABLE dbo.tbl_mst_user (
    user_code varchar(20) NOT NULL,
    user_name varchar(100) NOT NULL,
    active char(1) NULL DEFAULT 'Y',
    loc_code varchar(20) NULL,
    user_type varchar(10) NULL,
    sahli_code varchar(10) NULL,
    addr2 varchar(100) NULL,
    level int NULL,
    civil_id varchar(30) NULL,
    addr1 varchar(100) NULL,
    Phone varchar(50) NULL,
    email_id varchar(100) NULL,
    -- as clsCryptography.Encrypt gives it: Base64 of an RSA block (172 characters)
    pwd varchar(500) NULL,
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    created_dt datetime NULL DEFAULT getdate(),
    created_by varchar(20) NULL,
    CONSTRAINT PK_tbl_mst_user PRIMARY KEY (user_code)
)
GO

CREATE TABLE dbo.tbl_mst_user_department (
    user_code varchar(20) NOT NULL,
    department_id int NOT NULL,
    CONSTRAINT PK_tbl_mst_user_department PRIMARY KEY (user_code, department_id)
)
GO

CREATE TABLE dbo.tbl_mst_user_level (
    level_code int NOT NULL,
    level_desc varchar(500) NULL,
    CONSTRAINT PK_tbl_mst_user_level PRIMARY KEY (level_code)
)
GO

CREATE TABLE dbo.tbl_mst_user_log (
    log_id int NOT NULL,
    user_code varchar(20) NULL,
    login_dt datetime NULL,
    logout_dt datetime NULL,
    CONSTRAINT PK_tbl_mst_user_log PRIMARY KEY (log_id)
)
GO

CREATE TABLE dbo.tbl_pur_invoice_hdr (
    aub_no varchar(30) NOT NULL,
    aub_date datetime NULL,
    policy_no varchar(30) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    created_by varchar(20) NULL,
    protection_value int NULL,
    CONSTRAINT PK_tbl_pur_invoice_hdr PRIMARY KEY (aub_no)
)
GO

CREATE TABLE dbo.tbl_Rel_Loc (
    parent varchar(35) NOT NULL,
    child varchar(35) NOT NULL,
    CONSTRAINT PK_tbl_Rel_Loc PRIMARY KEY (parent, child)
)
GO

CREATE TABLE dbo.tbl_sahli_account (
    shw_code varchar(20) NULL,
    wksp_code varchar(20) NULL,
    sahli_account_code varchar(20) NULL,
    service_project_code varchar(20) NULL
)
GO

CREATE TABLE dbo.tbl_sahli_customer (
    loc_code varchar(20) NULL,
    sahli_customer_code varchar(20) NULL
)
GO

CREATE TABLE dbo.tbl_sahli_store (
    loc_code varchar(20) NOT NULL,
    sahli_store_code varchar(20) NULL,
    CONSTRAINT PK_tbl_sahli_store PRIMARY KEY (loc_code)
)
GO

CREATE TABLE dbo.tbl_sal_coupon (
    coupon_amount decimal(18,3) NULL,
    status varchar(20) NULL,
    sold_loc_code varchar(20) NULL,
    sold_dt datetime NULL,
    inv_no varchar(30) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    ex_loc_code varchar(20) NULL
)
GO

CREATE TABLE dbo.tbl_sal_gsm_det (
    gsm_no varchar(30) NOT NULL,
    line_no int NOT NULL,
    bill_no varchar(30) NULL,
    mobile_no varchar(100) NULL,
    paid_amt decimal(18,3) NULL,
    bill_amt decimal(18,3) NULL,
    CONSTRAINT PK_tbl_sal_gsm_det PRIMARY KEY (gsm_no, line_no)
)
GO

CREATE TABLE dbo.tbl_sal_gsm_hdr (
    gsm_no varchar(30) NOT NULL,
    trn_dt datetime NULL,
    custm_code int NULL,
    total_bill_amt decimal(18,3) NULL,
    total_paid_amt decimal(18,3) NULL,
    pmt_amt decimal(18,3) NULL,
    redeem decimal(18,3) NULL,
    cash decimal(18,3) NULL,
    earned_lty_pts int NULL,
    total_lty_pts int NULL,
    redeem_pts int NULL,
    avail_kd decimal(18,3) NULL,
    pmt_mode varchar(20) NULL,
    src_code varchar(20) NULL,
    src_gp_code varchar(20) NULL,
    others varchar(20) NULL,
    remarks varchar(500) NULL,
    loc_code varchar(20) NULL,
    user_code varchar(20) NULL,
    CONSTRAINT PK_tbl_sal_gsm_hdr PRIMARY KEY (gsm_no)
)
GO

CREATE TABLE dbo.tbl_sal_inv_sct (
    loc_code varchar(20) NULL,
    custm_code int NULL,
    inv_no varchar(30) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    sct_id varchar(30) NULL,
    fname varchar(100) NULL,
    last_name varchar(100) NULL
)
GO

CREATE TABLE dbo.tbl_sal_invoice_det (
    line_no int IDENTITY(1,1) NOT NULL,
    inv_no varchar(30) NULL,
    stk_code varchar(35) NULL,
    qty int NULL,
    final_price decimal(18,3) NULL,
    offer_save decimal(18,3) NULL,
    model_code varchar(20) NULL,
    cat_code varchar(20) NULL,
    mobile_slno varchar(30) NULL,
    price decimal(18,3) NULL,
    disc decimal(18,3) NULL,
    prmt_code int NULL,
    CONSTRAINT PK_tbl_sal_invoice_det PRIMARY KEY (line_no)
)
GO

CREATE TABLE dbo.tbl_sal_invoice_hdr (
    inv_no varchar(30) NOT NULL,
    trn_dt datetime NULL,
    offer_no int NULL,
    loc_code varchar(20) NULL,
    custm_code int NULL,
    user_code varchar(20) NULL,
    total_final_price decimal(18,3) NULL,
    offer_discount decimal(18,3) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    shw_disc decimal(18,3) NULL,
    disc_type int NULL,
    total_price decimal(18,3) NULL,
    total_disc decimal(18,3) NULL,
    redeem decimal(18,3) NULL,
    pmt_amt decimal(18,3) NULL,
    cash decimal(18,3) NULL,
    earned_lty_pts int NULL,
    total_lty_pts int NULL,
    avail_kd decimal(18,3) NULL,
    redeem_pts int NULL,
    pmt_mode varchar(20) NULL,
    src_code varchar(20) NULL,
    src_gp_code varchar(20) NULL,
    others varchar(20) NULL,
    remarks varchar(500) NULL,
    bargain varchar(20) NULL,
    coupon_no varchar(30) NULL,
    created_by varchar(20) NULL,
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_sal_invoice_hdr PRIMARY KEY (inv_no)
)
GO

CREATE TABLE dbo.tbl_sal_jsc_card (
    created_dt datetime NULL DEFAULT getdate(),
    custm_name varchar(100) NULL,
    custm_phone varchar(100) NULL,
    custm_mobile varchar(100) NULL,
    custm_address varchar(100) NULL,
    custm_id varchar(30) NULL,
    custm_city varchar(100) NULL,
    device_type varchar(100) NULL,
    price decimal(18,3) NULL,
    subs_type varchar(20) NULL,
    smart_slno varchar(30) NULL,
    checked char(1) NULL DEFAULT 'N',
    custm_card_slno varchar(30) NULL
)
GO

CREATE TABLE dbo.tbl_sal_return_det (
    ret_no varchar(30) NOT NULL,
    inv_line_no int NOT NULL,
    stk_code varchar(35) NULL,
    cat_code varchar(20) NULL,
    rev_amt decimal(18,3) NULL,
    inv_qty int NULL,
    disc_reversal decimal(18,3) NULL,
    CONSTRAINT PK_tbl_sal_return_det PRIMARY KEY (ret_no, inv_line_no)
)
GO

CREATE TABLE dbo.tbl_sal_return_hdr (
    ret_no varchar(30) NOT NULL,
    loc_code varchar(20) NULL,
    custm_inv_no varchar(30) NULL,
    trn_dt datetime NULL,
    custm_code int NULL,
    user_code varchar(20) NULL,
    total_rev_amt decimal(18,3) NULL,
    shw_disc_reversal decimal(18,3) NULL,
    total_disc_reversal decimal(18,3) NULL,
    disc_reversal decimal(18,3) NULL,
    unredeem decimal(18,3) NULL,
    lost_lty_pts int NULL,
    avail_lty_pts int NULL,
    unredeem_pts int NULL,
    remarks varchar(500) NULL,
    disc_type int NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_sal_return_hdr PRIMARY KEY (ret_no)
)
GO

CREATE TABLE dbo.tbl_sal_visit (
    visit_dt datetime NULL,
    user_code varchar(20) NULL,
    custm_code int NULL
)
GO

CREATE TABLE dbo.tbl_ser_cc_det (
    ord_no varchar(30) NULL,
    trn_dt datetime NULL,
    quest_code varchar(20) NULL,
    quest_feedback varchar(20) NULL,
    loc_code varchar(20) NULL
)
GO

CREATE TABLE dbo.tbl_ser_cc_hdr (
    ord_no varchar(30) NOT NULL,
    trn_dt datetime NULL,
    custm_code int NULL,
    cross_sel_access varchar(20) NULL,
    cross_sel_model varchar(20) NULL,
    cross_sel_atchmt varchar(20) NULL,
    cross_sel_remarks varchar(500) NULL,
    loc_code varchar(20) NULL,
    user_code varchar(20) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_ser_cc_hdr PRIMARY KEY (ord_no)
)
GO

CREATE TABLE dbo.tbl_ser_cct_ref (
    model_code varchar(20) NULL,
    stk_code varchar(35) NULL,
    cct_ref varchar(30) NULL,
    cct_desc varchar(500) NULL,
    repair_module varchar(30) NULL,
    ser_code varchar(20) NULL,
    ser_level varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate()
)
GO

CREATE TABLE dbo.tbl_ser_fault (
    fault_code varchar(20) NOT NULL,
    fault_desc varchar(500) NULL,
    active char(1) NULL,
    CONSTRAINT PK_tbl_ser_fault PRIMARY KEY (fault_code)
)
GO

CREATE TABLE dbo.tbl_ser_general_spare_request (
    issue_code int NOT NULL,
    asked_status varchar(10) NULL,
    user_code varchar(20) NULL,
    asked_to_loc_code varchar(20) NULL,
    asked_from_loc_code varchar(20) NULL,
    asked_ord_no varchar(30) NULL,
    asked_date datetime NULL,
    asked_qty int NULL,
    asked_stk_code varchar(35) NULL,
    CONSTRAINT PK_tbl_ser_general_spare_request PRIMARY KEY (issue_code)
)
GO

CREATE TABLE dbo.tbl_ser_invoice_det (
    inv_no varchar(30) NOT NULL,
    line_no int NOT NULL,
    stk_code varchar(35) NULL,
    qty int NULL,
    price decimal(18,3) NULL,
    chargeable char(1) NULL,
    stk_desc varchar(500) NULL,
    show_in_bill char(1) NULL,
    CONSTRAINT PK_tbl_ser_invoice_det PRIMARY KEY (inv_no, line_no)
)
GO

CREATE TABLE dbo.tbl_ser_invoice_hdr (
    inv_no varchar(30) NOT NULL,
    loc_code varchar(20) NULL,
    ord_no varchar(30) NULL,
    trn_dt datetime NULL,
    maintenance_disc decimal(18,3) NULL,
    shw_disc decimal(18,3) NULL,
    wksp_charge decimal(18,3) NULL,
    labour_charge decimal(18,3) NULL,
    loaner_phone_cost decimal(18,3) NULL,
    spare_charge_total decimal(18,3) NULL,
    cash decimal(18,3) NULL,
    model_code varchar(20) NULL,
    mobile_slno varchar(30) NULL,
    custm_code int NULL,
    custm_name varchar(100) NULL,
    phone1 varchar(100) NULL,
    src_code varchar(20) NULL,
    src_gp_code varchar(20) NULL,
    pmt_mode varchar(20) NULL,
    loaner_phone_returned char(1) NULL,
    earned_lty_pts int NULL,
    total_lty_pts int NULL,
    redeem_pts int NULL,
    avail_kd decimal(18,3) NULL,
    grand_total decimal(18,3) NULL,
    redeem_amt decimal(18,3) NULL,
    pmt_amt decimal(18,3) NULL,
    remarks varchar(500) NULL,
    others varchar(20) NULL,
    user_code varchar(20) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_ser_invoice_hdr PRIMARY KEY (inv_no)
)
GO

CREATE TABLE dbo.tbl_ser_ord_estimate_det (
    ord_no varchar(30) NOT NULL,
    line_no int NOT NULL,
    sympt_code varchar(20) NULL,
    fault_code varchar(20) NULL,
    key_repair varchar(10) NULL,
    part_code varchar(35) NULL,
    CCT varchar(30) NULL,
    repair_module varchar(30) NULL,
    qty_estimate int NULL,
    spares_charge decimal(18,3) NULL,
    active char(1) NULL DEFAULT 'Y',
    chargeable char(1) NULL,
    model_code varchar(20) NULL,
    qty_received int NULL,
    show_in_bill char(1) NULL,
    billing_type char(1) NULL,
    loc_code varchar(20) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_ser_ord_estimate_det PRIMARY KEY (ord_no, line_no)
)
GO

CREATE TABLE dbo.tbl_ser_ord_estimate_hdr (
    ord_no varchar(30) NOT NULL,
    labour_charge decimal(18,3) NULL,
    sw_ver_old varchar(100) NULL,
    sw_ver_new varchar(100) NULL,
    ser_code varchar(20) NULL,
    ser_level varchar(10) NULL,
    maintenance_disc decimal(18,3) NULL,
    wksp_charge decimal(18,3) NULL,
    total_spares_charge decimal(18,3) NULL,
    custm_approved char(1) NULL,
    qlty_failed_count int NULL,
    ime_status varchar(10) NULL,
    tech_rmk varchar(500) NULL,
    tech_ime_rmk varchar(500) NULL,
    supervisor_rmk varchar(500) NULL,
    callcenter_rmk varchar(500) NULL,
    qlty_rmk varchar(500) NULL,
    sticker_Y_N char(1) NULL,
    loc_code varchar(20) NULL,
    user_code varchar(20) NULL,
    upd_by varchar(20) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_ser_ord_estimate_hdr PRIMARY KEY (ord_no)
)
GO

CREATE TABLE dbo.tbl_ser_order (
    ord_no varchar(10) NOT NULL,
    status int NULL,
    custm_code int NULL,
    wksp_code varchar(20) NULL,
    loc_code varchar(20) NULL,
    loc_code_deliv varchar(20) NULL,
    stk_code varchar(35) NULL,
    loaner_slno varchar(30) NULL,
    swap_status char(1) NULL,
    wksp_rmk varchar(500) NULL,
    atchmt char(1) NULL,
    logistic_rmk varchar(500) NULL,
    model_code varchar(20) NULL,
    trn_dt datetime NULL,
    billing_type char(1) NULL,
    stk_desc varchar(500) NULL,
    mobile_slno varchar(30) NULL,
    ser_sts varchar(10) NULL,
    estimate decimal(18,3) NULL,
    rpt_problem varchar(500) NULL,
    sympt_code1 varchar(20) NULL,
    sympt_desc1 varchar(500) NULL,
    sympt_code2 varchar(20) NULL,
    sympt_desc2 varchar(500) NULL,
    sympt_code3 varchar(20) NULL,
    sympt_desc3 varchar(500) NULL,
    sympt_code4 varchar(20) NULL,
    sympt_desc4 varchar(500) NULL,
    fwd_drv_alloc_dt datetime NULL,
    fwd_drv varchar(20) NULL,
    ret_drv varchar(20) NULL,
    logistic_in_dt datetime NULL,
    logistic_out_dt datetime NULL,
    remarks varchar(500) NULL,
    qlty_approved_status char(1) NULL,
    cross_sel_req char(1) NULL,
    tech_code varchar(20) NULL,
    ime_tech_code varchar(20) NULL,
    ord_no_prev varchar(10) NULL,
    ord_no_new varchar(10) NULL,
    backup_req char(1) NULL,
    user_code varchar(20) NULL,
    bt_no varchar(20) NULL,
    deliv_date datetime NULL,
    boxno varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    mobile_vfy varchar(10) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    created_by varchar(20) NULL,
    upd_by varchar(20) NULL,
    mobile_type varchar(2) NULL,
    wksp_level int NULL,
    CONSTRAINT PK_tbl_ser_order PRIMARY KEY (ord_no)
)
GO

CREATE TABLE dbo.tbl_ser_order_alloc (
    ord_no varchar(30) NULL,
    tech_code varchar(20) NULL,
    tech_accept char(1) NULL,
    alloc_count int NULL
)
GO

CREATE TABLE dbo.tbl_ser_order_status (
    ord_no varchar(30) NOT NULL,
    event_seq_no int NOT NULL,
    status int NULL,
    login_dt datetime NULL,
    created_dt datetime NULL DEFAULT getdate(),
    logout_dt datetime NULL,
    user_code varchar(20) NULL,
    department varchar(50) NULL,
    loc_code varchar(20) NULL,
    CONSTRAINT PK_tbl_ser_order_status PRIMARY KEY (ord_no, event_seq_no)
)
GO

CREATE TABLE dbo.tbl_ser_order_waiting (
    ord_no varchar(30) NOT NULL,
    wait_status char(1) NULL,
    CONSTRAINT PK_tbl_ser_order_waiting PRIMARY KEY (ord_no)
)
GO

CREATE TABLE dbo.tbl_ser_pur_ord (
    pur_ord_no varchar(20) NOT NULL,
    stk_code varchar(35) NOT NULL,
    pur_ord_dt datetime NULL,
    model_code varchar(20) NULL,
    pur_ord_qty int NULL,
    total_rec_qty int NULL,
    loc_code varchar(20) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_ser_pur_ord PRIMARY KEY (pur_ord_no, stk_code)
)
GO

CREATE TABLE dbo.tbl_ser_repair_parts (
    sympt_code varchar(20) NULL,
    fault_code varchar(20) NULL,
    part_code varchar(35) NULL,
    line_no int NULL,
    ord_no varchar(30) NULL,
    key_repair varchar(10) NULL,
    CCT varchar(30) NULL,
    repair_module varchar(30) NULL,
    loc_code varchar(20) NULL,
    qty int NULL
)
GO

CREATE TABLE dbo.tbl_ser_spares_req_isu (
    req_no varchar(30) NOT NULL,
    line_no int NOT NULL,
    ord_no varchar(30) NULL,
    stk_code varchar(35) NULL,
    req_qty int NULL,
    req_by varchar(20) NULL,
    req_dt datetime NULL,
    issued_qty int NULL,
    loc_code varchar(20) NULL,
    issued_by varchar(20) NULL,
    issued_dt datetime NULL,
    tech_rmk varchar(500) NULL,
    str_rmk varchar(500) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_ser_spares_req_isu PRIMARY KEY (req_no, line_no)
)
GO

CREATE TABLE dbo.tbl_ser_swap_isu (
    swap_mobile_slno varchar(30) NULL,
    ord_no varchar(30) NULL,
    ser_mobile_slno varchar(30) NULL,
    swap_dt datetime NULL,
    swap_reason varchar(500) NULL,
    remarks varchar(500) NULL,
    loc_code varchar(20) NULL,
    user_code varchar(20) NULL
)
GO

CREATE TABLE dbo.tbl_ser_swap_rec (
    mobile_slno varchar(30) NOT NULL,
    loc_code varchar(20) NULL,
    model_code varchar(20) NULL,
    box_no varchar(20) NULL,
    repair_status_type varchar(20) NULL,
    stk_code varchar(35) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_ser_swap_rec PRIMARY KEY (mobile_slno)
)
GO

CREATE TABLE dbo.tbl_ser_symp (
    sympt_code varchar(20) NOT NULL,
    sympt_desc varchar(500) NULL,
    active char(1) NULL,
    CONSTRAINT PK_tbl_ser_symp PRIMARY KEY (sympt_code)
)
GO

CREATE TABLE dbo.tbl_str_adjustment_det (
    cat_code varchar(20) NULL,
    mobile_slno varchar(30) NULL,
    stk_code varchar(35) NULL,
    model_code varchar(20) NULL,
    loc_code varchar(20) NULL,
    qty int NULL,
    adj_no varchar(30) NULL
)
GO

CREATE TABLE dbo.tbl_str_adjustment_hdr (
    adj_no varchar(30) NOT NULL,
    trn_dt datetime NULL,
    adj_type varchar(20) NULL,
    cat_code varchar(20) NULL,
    remarks varchar(500) NULL,
    loc_code varchar(20) NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_str_adjustment_hdr PRIMARY KEY (adj_no)
)
GO

CREATE TABLE dbo.tbl_str_AWB_hdr (
    policyNo varchar(30) NOT NULL,
    trn_dt datetime NULL,
    cargo varchar(100) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    status int NULL,
    CONSTRAINT PK_tbl_str_AWB_hdr PRIMARY KEY (policyNo)
)
GO

CREATE TABLE dbo.tbl_str_box_det (
    trfNo varchar(10) NULL,
    boxno int NULL,
    notes varchar(500) NULL,
    trn_dt datetime NULL
)
GO

CREATE TABLE dbo.tbl_str_receipt_det (
    rec_no varchar(30) NULL,
    stk_code varchar(35) NULL,
    mobile_slno varchar(30) NULL,
    line_no int NULL,
    qty int NULL
)
GO

CREATE TABLE dbo.tbl_str_receipt_hdr (
    rec_no varchar(30) NOT NULL,
    cash decimal(18,3) NULL,
    trn_dt datetime NULL,
    loc_code varchar(20) NULL,
    remarks varchar(500) NULL,
    user_code varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_str_receipt_hdr PRIMARY KEY (rec_no)
)
GO

CREATE TABLE dbo.tbl_str_snapshot (
    loc_code varchar(20) NULL,
    stk_code varchar(35) NULL,
    qty int NULL,
    qtyFullStock int NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    cat_code varchar(20) NULL,
    mobile_type varchar(2) NULL
)
GO

CREATE TABLE dbo.tbl_str_transfer_det (
    mobile_slno varchar(30) NULL,
    from_loc_code varchar(20) NULL,
    to_loc_code varchar(20) NULL,
    trf_no varchar(30) NULL,
    mobile_type varchar(2) NULL,
    qty int NULL,
    line_no int NULL,
    stk_code varchar(35) NULL
)
GO

CREATE TABLE dbo.tbl_str_transfer_hdr (
    trf_no varchar(30) NOT NULL,
    remarks varchar(500) NULL,
    yearly_sn varchar(20) NULL,
    drv_code varchar(20) NULL,
    trn_dt datetime NULL,
    mobile_type varchar(2) NULL,
    issue_loc_code varchar(20) NULL,
    receive_loc_code varchar(20) NULL,
    loc_code varchar(20) NULL,
    user_code varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_str_transfer_hdr PRIMARY KEY (trf_no)
)
GO

CREATE TABLE dbo.tbl_strt_AWB_det (
    boxno int NULL,
    policyNo varchar(30) NULL
)
GO

CREATE TABLE dbo.tbl_tech_target (
    user_code varchar(20) NULL,
    target decimal(18,3) NULL
)
GO

CREATE TABLE dbo.tbl_umt_functionality (
    fn_id int IDENTITY(1,1) NOT NULL,
    module_id int NULL,
    menu_id int NULL,
    fn_name varchar(100) NULL,
    fn_path varchar(500) NULL,
    order_id int NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    CONSTRAINT PK_tbl_umt_functionality PRIMARY KEY (fn_id)
)
GO

CREATE TABLE dbo.tbl_umt_location (
    user_code varchar(20) NOT NULL,
    loc_code varchar(10) NOT NULL,
    CONSTRAINT PK_tbl_umt_location PRIMARY KEY (user_code, loc_code)
)
GO

CREATE TABLE dbo.tbl_umt_menu (
    menu_id int NOT NULL,
    menu_name varchar(100) NULL,
    module_id int NULL,
    order_id int NULL,
    CONSTRAINT PK_tbl_umt_menu PRIMARY KEY (menu_id)
)
GO

CREATE TABLE dbo.tbl_umt_module (
    module_id int NOT NULL,
    module_name varchar(100) NOT NULL,
    CONSTRAINT PK_tbl_umt_module PRIMARY KEY (module_id)
)
GO

CREATE TABLE dbo.tbl_umt_role (
    role_id int IDENTITY(1,1) NOT NULL,
    role_name varchar(100) NOT NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    CONSTRAINT PK_tbl_umt_role PRIMARY KEY (role_id)
)
GO

CREATE TABLE dbo.tbl_umt_role_functionality (
    role_id int NOT NULL,
    fn_id int NOT NULL,
    module_id int NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_umt_role_functionality PRIMARY KEY (role_id, fn_id)
)
GO

CREATE TABLE dbo.tbl_umt_role_functionality_pages (
    cat_code varchar(20) NULL,
    model_code varchar(20) NULL,
    user_code varchar(20) NULL,
    page_name varchar(100) NULL,
    functionality varchar(100) NULL
)
GO

CREATE TABLE dbo.tbl_umt_user_role (
    user_code varchar(20) NOT NULL,
    role_id int NOT NULL,
    created_by varchar(20) NULL,
    created_dt datetime NULL DEFAULT getdate(),
    upd_by varchar(20) NULL,
    upd_dt datetime NULL DEFAULT getdate(),
    CONSTRAINT PK_tbl_umt_user_role PRIMARY KEY (user_code, role_id)
)
GO

CREATE TABLE dbo.tbl_umt_usertype_category (
    user_type varchar(20) NOT NULL,
    cat_code varchar(20) NOT NULL,
    CONSTRAINT PK_tbl_umt_usertype_category PRIMARY KEY (user_type, cat_code)
)
GO

CREATE TABLE dbo.tbl_umt_usertype_model (
    user_type varchar(20) NOT NULL,
    model_code varchar(20) NOT NULL,
    CONSTRAINT PK_tbl_umt_usertype_model PRIMARY KEY (user_type, model_code)
)
GO

CREATE TABLE dbo.tbl_User_Feature (
    Feature_ID int NULL,
    Active_YN int NULL,
    EMP_Code varchar(20) NULL
)
GO

CREATE TABLE dbo.tbl_User_Group (
    Group_ID int NULL,
    EMP_Code varchar(20) NULL
)
GO

CREATE TABLE dbo.tempError (
    error_code varchar(30) NULL,
    error_desc varchar(500) NULL
)
GO
