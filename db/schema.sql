-- Tables of the discharge summary page. Loading this file again changes nothing.

CREATE TABLE IF NOT EXISTS hospital_settings (
    hs_slno            integer PRIMARY KEY,
    deptwise_templates char(1) NOT NULL DEFAULT 'N',
    web_image_path     varchar(200) NOT NULL
);
-- The image file server is the folder PatientFiles/ that nginx serves (host/nginx.conf).
INSERT INTO hospital_settings (hs_slno, deptwise_templates, web_image_path)
VALUES (1, 'N', 'http://127.0.0.1:8470/PatientFiles') ON CONFLICT DO NOTHING;

CREATE TABLE IF NOT EXISTS doctor (
    do_code varchar(20) PRIMARY KEY,
    do_name varchar(100) NOT NULL,
    dp_code varchar(20)
);

CREATE TABLE IF NOT EXISTS doctor_settings (
    do_code                    varchar(20) PRIMARY KEY REFERENCES doctor,
    display_opconsult_data_ds  char(1) NOT NULL DEFAULT 'N'
);

-- Discharge summary template: the fields of a department's summary, in display order.
CREATE TABLE IF NOT EXISTS ds_template_column (
    slno                   serial PRIMARY KEY,
    dp_code                varchar(20) NOT NULL,
    dtc_order              integer NOT NULL DEFAULT 0,
    dtc_desc               varchar(100) NOT NULL,
    dtc_displaydesc        varchar(100) NOT NULL,
    dtc_ctrltype           varchar(2) NOT NULL DEFAULT 'TA',  -- TA text area, else a text box
    dtc_texttype           char(1) NOT NULL DEFAULT 'T',      -- T text, N number, D date
    dtc_dbcolumnname       varchar(30) NOT NULL,              -- column of discharge_summary
    dtc_predisdbcoulmnname varchar(30),                       -- column of clinical_summary
    dtc_template           char(1) NOT NULL DEFAULT 'N',      -- Y: the field has templates
    dtc_description        text                               -- standard text that Apply template adds
);

-- Templates of a field, under the type code the page derives from DTC_DESC.
CREATE TABLE IF NOT EXISTS ds_template_text (
    tmc_slno     serial PRIMARY KEY,
    tmc_typecode varchar(60) NOT NULL,
    dtc_slno     integer NOT NULL REFERENCES ds_template_column,
    dp_code      varchar(20),
    tmc_desc     text NOT NULL,
    dtc_default  char(1) NOT NULL DEFAULT 'N'  -- Y: fills an empty field
);

CREATE TABLE IF NOT EXISTS discharge_summary (
    ds_slno           serial PRIMARY KEY,
    ip_no             varchar(20) NOT NULL,
    do_code           varchar(20) NOT NULL,
    cv_slno           varchar(20) NOT NULL DEFAULT '',
    tr_slno           varchar(20) NOT NULL DEFAULT '',
    dsc_approval      char(1) NOT NULL DEFAULT 'N',
    dsc_clinical      text,
    dsc_diagnosis     text,
    dsc_investigation text,
    dsc_treatment     text,
    dsc_condition     text,
    dsc_advice        text,
    dsc_review        text
);

-- NewMode: one row per summary and template column.
CREATE TABLE IF NOT EXISTS discharge_summary_detail (
    ds_slno         integer NOT NULL REFERENCES discharge_summary,
    dtc_slno        integer NOT NULL REFERENCES ds_template_column,
    dsc_description text,
    PRIMARY KEY (ds_slno, dtc_slno)
);

-- The user who has a discharge summary open.
CREATE TABLE IF NOT EXISTS ds_open_user (
    pt_no     varchar(20) NOT NULL,
    ip_no     varchar(20) NOT NULL,
    cv_slno   varchar(20) NOT NULL,
    user_open varchar(20) NOT NULL,
    username  varchar(100),
    PRIMARY KEY (pt_no, ip_no, cv_slno)
);

CREATE TABLE IF NOT EXISTS ds_image (
    img_slno  serial PRIMARY KEY,
    ds_slno   integer NOT NULL REFERENCES discharge_summary,
    imagefrom varchar(10) NOT NULL,  -- DYN: drawn or captured in an EMR form, path under the image server
    icc_data  varchar(300) NOT NULL, -- else a file in the patient's folder
    edc_desc  varchar(200)
);

-- Clinical summary written before discharge.
CREATE TABLE IF NOT EXISTS clinical_summary (
    cs_slno          serial PRIMARY KEY,
    ip_no            varchar(20) NOT NULL,
    do_code          varchar(20) NOT NULL,
    pt_no            varchar(20) NOT NULL,
    cs_typeslno      varchar(20) NOT NULL DEFAULT '',  -- CvSlno or TrSlno
    cs_clinical      text,
    cs_diagnosis     text,
    cs_investigation text,
    cs_treatment     text
);

CREATE TABLE IF NOT EXISTS op_consultation (
    con_id   serial PRIMARY KEY,
    pt_no    varchar(20) NOT NULL,
    do_code  varchar(20) NOT NULL,
    con_date timestamp NOT NULL DEFAULT now()
);

CREATE TABLE IF NOT EXISTS op_complaint (
    edc_slno    serial PRIMARY KEY,
    con_id      integer NOT NULL REFERENCES op_consultation,
    edc_remarks text
);

CREATE TABLE IF NOT EXISTS ot_note (
    otnote_code   serial PRIMARY KEY,
    pt_no         varchar(20) NOT NULL,
    opip          varchar(2) NOT NULL,
    ip_no         varchar(20),
    ot_date       timestamp,
    oprprocedure  text,
    desc_proc     text,
    oper_findings text,
    postoper      text
);

CREATE TABLE IF NOT EXISTS ot_note_surgeon (
    otnote_code integer NOT NULL REFERENCES ot_note,
    sp_name     varchar(100)
);

CREATE TABLE IF NOT EXISTS ot_note_image (
    img_slno    serial PRIMARY KEY,
    otnote_code integer NOT NULL REFERENCES ot_note,
    phy_desc    varchar(100) NOT NULL,  -- folder in the patient's folder
    filename    varchar(200) NOT NULL
);

-- Outpatient visit summary template: the fields of a department's visit summary, in display order.
CREATE TABLE IF NOT EXISTS op_summary_template_column (
    otc_slno         serial PRIMARY KEY,
    dp_code          varchar(20) NOT NULL,
    otc_order        integer NOT NULL DEFAULT 0,
    otc_displaydesc  varchar(100) NOT NULL,
    otc_ctrltype     varchar(2) NOT NULL DEFAULT 'TA',
    otc_texttype     char(1) NOT NULL DEFAULT 'T',
    otc_dbcolumnname varchar(30) NOT NULL  -- column of op_visit_summary
);

CREATE TABLE IF NOT EXISTS op_visit_summary (
    pt_no           varchar(20) NOT NULL,
    visit_no        varchar(20) NOT NULL,
    do_code         varchar(20) NOT NULL,
    ovs_complaints  text,
    ovs_diagnosis   text,
    ovs_advice      text,
    ovs_weight      numeric(8, 2),
    ovs_review_date date,
    PRIMARY KEY (pt_no, visit_no, do_code)
);
