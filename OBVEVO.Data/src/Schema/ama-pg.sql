-- PostgreSQL schema of the program's database, in its plainest form: the tables the code reads
-- and writes, with the fixed reference rows whose ids DBCommon.GetGuid returns (the enum value is
-- the first group of the id). Create an empty database and run this file in it:
--   createdb ama && psql -d ama -v ON_ERROR_STOP=1 -f OBVEVO.Data/src/Schema/ama-pg.sql

-- ===== System =====================================================================
-- Key/value settings of the database. VERSION is the database version the program checks
-- (DBCommon.GetDBMasterVersion): a database made from this file is current.
CREATE TABLE SystemTable (
    Key   varchar(50) PRIMARY KEY,
    Value text
);
INSERT INTO SystemTable (Key, Value) VALUES ('VERSION', '6.200.1');
-- The program writes dates as text in its Russian culture, day first: every connection to the database reads them so.
DO $$ BEGIN EXECUTE format('ALTER DATABASE %I SET datestyle = ''ISO, DMY''', current_database()); END $$;

-- ===== Reference: procedure types (DBCommon.ManagerProcedureType) ====================
-- System rows have no parent; a user-defined procedure (custom) points at its system type.
CREATE TABLE ProcedureList (
    procedure_id uuid PRIMARY KEY,
    name         varchar(255),
    shortname    varchar(50),
    readablename varchar(255),
    parent_id    uuid REFERENCES ProcedureList (procedure_id),
    custom       boolean NOT NULL DEFAULT false,
    managertitle text,
    padezh_name  text
);
INSERT INTO ProcedureList (procedure_id, name, shortname) VALUES
    ('00000001-0000-0000-0000-000000000000', 'Наблюдение', 'Н'),
    ('00000002-0000-0000-0000-000000000000', 'Конкурсное производство', 'КП'),
    ('00000003-0000-0000-0000-000000000000', 'Внешнее управление', 'ВУ'),
    ('00000004-0000-0000-0000-000000000000', 'Отсутствующий должник', 'ОД'),
    ('00000005-0000-0000-0000-000000000000', 'Наблюдение', 'Н'),
    ('00000006-0000-0000-0000-000000000000', 'Конкурсное производство', 'КП'),
    ('00000007-0000-0000-0000-000000000000', 'Внешнее управление', 'ВУ'),
    ('00000008-0000-0000-0000-000000000000', 'Отсутствующий должник', 'ОД'),
    ('00000009-0000-0000-0000-000000000000', 'Реструктуризация долгов', 'РД'),
    ('0000000a-0000-0000-0000-000000000000', 'Реализация имущества', 'РИ'),
    ('0000000b-0000-0000-0000-000000000000', 'Умерший должник', 'УД');
-- The manager's title and the kind's name in the genitive for the system procedure kinds (texts of messages).
UPDATE ProcedureList SET managertitle = 'временный управляющий', padezh_name = 'наблюдения' WHERE shortname = 'Н' AND NOT custom;
UPDATE ProcedureList SET managertitle = 'конкурсный управляющий', padezh_name = 'конкурсного производства' WHERE shortname IN ('КП', 'ОД') AND NOT custom;
UPDATE ProcedureList SET managertitle = 'внешний управляющий', padezh_name = 'внешнего управления' WHERE shortname = 'ВУ' AND NOT custom;
UPDATE ProcedureList SET managertitle = 'финансовый управляющий', padezh_name = 'реструктуризации долгов' WHERE shortname = 'РД' AND NOT custom;
UPDATE ProcedureList SET managertitle = 'финансовый управляющий', padezh_name = 'реализации имущества' WHERE shortname IN ('РИ', 'УД') AND NOT custom;

-- ===== Reference: contact types (DBCommon.ContactType) ===============================
CREATE TABLE ContactType (
    type_id uuid PRIMARY KEY,
    name    varchar(255),
    bank boolean,
    commissioner boolean,
    company boolean,
    judg boolean,
    other boolean,
    person boolean,
    press boolean,
    selfcontrol boolean,
    tax boolean
);
INSERT INTO ContactType (type_id, name) VALUES
    ('00000001-0000-0000-0000-000000000000', 'Физическое лицо'),
    ('00000002-0000-0000-0000-000000000000', 'Суд'),
    ('00000003-0000-0000-0000-000000000000', 'Организация'),
    ('00000004-0000-0000-0000-000000000000', 'СМИ'),
    ('00000005-0000-0000-0000-000000000000', 'Прочие'),
    ('00000006-0000-0000-0000-000000000000', 'Банк'),
    ('00000007-0000-0000-0000-000000000000', 'Налоговый орган'),
    ('00000008-0000-0000-0000-000000000000', 'Уполномоченный орган'),
    ('00000009-0000-0000-0000-000000000000', 'СРО');
UPDATE ContactType SET person = (type_id = '00000001-0000-0000-0000-000000000000'), judg = (type_id = '00000002-0000-0000-0000-000000000000'),
    company = (type_id = '00000003-0000-0000-0000-000000000000'), press = (type_id = '00000004-0000-0000-0000-000000000000'),
    other = (type_id = '00000005-0000-0000-0000-000000000000'), bank = (type_id = '00000006-0000-0000-0000-000000000000'),
    tax = (type_id = '00000007-0000-0000-0000-000000000000'), commissioner = (type_id = '00000008-0000-0000-0000-000000000000'),
    selfcontrol = (type_id = '00000009-0000-0000-0000-000000000000');

-- ===== Contacts (read by the duplicate-contact tool 034 through SELRERA) =====================
-- The contact book and the lists the duplicate search loads with it. Columns as SELRERA.DAL
-- maps them (ContactDbModel, CategoryDbModel, UserListDbModel).
CREATE TABLE Contact (
    contact_id         uuid PRIMARY KEY,
    type_id            uuid REFERENCES ContactType (type_id),
    firstname          varchar(255),
    lastname           varchar(255),
    middlename         varchar(255),
    sex                boolean NOT NULL DEFAULT false,
    post_index         varchar(20),
    region1            varchar(255),
    city               varchar(255),
    a_address          text,
    phone_code         varchar(20),
    phone              varchar(100),
    celphone           varchar(100),
    fax                varchar(100),
    description        text,
    inn                varchar(12),
    kpp                varchar(9),
    bank_name          varchar(255),
    bank_bik           varchar(20),
    bank_korrschet     varchar(30),
    bank_schet         varchar(30),
    isAccredited       boolean NOT NULL DEFAULT false,
    ogrn               varchar(15),
    author             uuid,
    bank_branch_name   varchar(255),
    bank_licschet      varchar(30),
    bank_is_structured boolean NOT NULL DEFAULT false,
    bank_requisites    text,
    sync_id            uuid,
    post_index2        varchar(20),
    region2            varchar(255),
    city2              varchar(255),
    a_address2         text,
    email              varchar(255),
    passport_id        uuid,
    passport_series    varchar(20),
    passport_number    varchar(20),
    passport_given     text,
    account_contact_id uuid,
    director           varchar(255),
    shortname          varchar(255),
    attach             boolean,
    bank               uuid,
    country            text,
    country2           text,
    date_birth         timestamp,
    fulladdress        text,
    id_region          integer,
    id_region_postal   integer,
    main_bank_id       uuid,
    -- The courts' register revision and case-number prefix, kept on their Contact rows (032 CourtContactDao).
    revision           bigint,
    number_prefix      varchar(255)
);

-- Categories of persons' identity documents and accounts (Contact.passport_id points here).
CREATE TABLE AccountCategory (
    category_id   uuid PRIMARY KEY,
    category_name varchar(255),
    category_type varchar(50),
    name          text,
    name_income   text,
    name_read     text,
    -- An account category has its own name in the expense list (name_outcome), beside the income name.
    name_outcome  text
);
-- The identity document a new person gets (AccountCategoryBO.PassportID; category_type P).
INSERT INTO AccountCategory (category_id, category_name, category_type) VALUES
    ('a0000001-0000-0000-0000-000000000000', 'Паспорт гражданина Российской Федерации', 'P');

-- Users of the program; the first one authors merged contacts that have no author.
CREATE TABLE UserList (
    user_id uuid PRIMARY KEY,
    sync_id uuid,
    accesslevel integer,
    account_summary_settings text,
    data_exchange_finish timestamp,
    data_exchange_settings text,
    email text,
    fullname text,
    login text,
    manager_id uuid,
    notify_about_task boolean,
    open_create_form_claim_cur boolean,
    password text,
    position text,
    scheduller_options text,
    settings_auto_exclude_living_wage smallint
);

-- ===== DataSets and TableAdapters =====================================================
-- The tables behind the typed DataSets (DataSets/<family>/*.xsd), one section per family, in
-- plain types (uuid for Guid columns). The names a Fill
-- takes from other tables (p_name, ContactTypeName …) and the columns starting with "_" that
-- the code computes are not columns of the tables.
-- ===== DataSet family: Account ===============================================================
CREATE TABLE AccountTransaction (
    transaction_id uuid NOT NULL,
    account_id uuid,
    amount numeric,
    author uuid,
    category text,
    creditor_claim_id uuid,
    cur_claim_id uuid,
    date_created timestamp,
    debtor_debt_id uuid,
    deptor_account_id uuid,
    docdate timestamp,
    docnum text,
    doctype text,
    fedresurs_message_num text,
    has_pinned_file boolean,
    income_is_confirmed boolean,
    is_debt_exact boolean,
    is_outcome_on_procedure boolean,
    merge_id uuid,
    notes text,
    outcome_is_confirmed boolean DEFAULT false,
    payer text,
    payer_inn text,
    payment_basing text,
    payment_date timestamp,
    sale_debtor_debt_id uuid,
    sale_item_id uuid,
    show_in_report boolean,
    subcategory text,
    transaction_date timestamp,
    transaction_type integer,
    manproc_id uuid,
    PRIMARY KEY (transaction_id)
);
CREATE TABLE Account (
    account_group integer,
    account_id uuid NOT NULL,
    account_name text,
    inreport boolean,
    is_main boolean,
    is_show_in_accounting_summary boolean,
    manproc_id uuid,
    notes text,
    undistributed text,
    -- The author (the procedure import, 104 ImportProcedureController, sets the importing user).
    author uuid,
    PRIMARY KEY (account_id)
);
-- A procedure's budget, its lines and the kinds of lines.
CREATE TABLE Budget (
    budget_id uuid NOT NULL,
    date_composition timestamp,
    date_modification timestamp,
    date_planned timestamp,
    manproc_id uuid,
    PRIMARY KEY (budget_id)
);
CREATE TABLE BudgetItem (
    budget_id uuid,
    description text,
    itemtype_id uuid,
    projected_expense numeric,
    real_expense numeric,
    total_expense numeric,
    budgetitem_id uuid PRIMARY KEY
);
CREATE TABLE BudgetItemType (
    custom boolean,
    expense_type integer,
    name text,
    procedure_id uuid,
    itemtype_id uuid PRIMARY KEY
);
CREATE TABLE BudgetSettings (
    category_id uuid,
    category_name text,
    isBinding boolean,
    itemtype_id uuid
);

-- ===== DataSet family: Action ================================================================
CREATE TABLE ActionList (
    action_id uuid NOT NULL,
    c_date timestamp,
    custom boolean,
    deadline integer,
    deadline_desc text,
    description text,
    from_date text,
    manager_id uuid,
    manproc_id uuid,
    name text,
    preposition_of_time text,
    priority integer,
    procedure_id uuid,
    recommendations text,
    skip_days integer,
    skip_months integer,
    work_days boolean,
    PRIMARY KEY (action_id)
);
CREATE TABLE ActionDocument (
    action_id uuid,
    custom boolean,
    d_documentgroup_id uuid,
    d_name text,
    doctype text,
    document_id uuid,
    procedure_id uuid
);
CREATE TABLE ActionStatus (
    action_id uuid,
    deadline_modified boolean,
    document_body text,
    done_action boolean,
    done_date timestamp,
    is_hided boolean,
    manproc_id uuid,
    planned_date timestamp
);
-- The tasks of the planning calendar as GARTARO.Domain.Appointment holds them (columns as 032's
-- ProcedurePlanningDao writes them; ref_id is the action or meeting a task stands for).
CREATE TABLE Appointments (
    appointment_date timestamp,
    appointment_end_date timestamp,
    assignee_id uuid,
    author_id uuid,
    debtor_id uuid,
    done boolean,
    google_event_id text,
    histories text,
    manproc_id uuid,
    send_to_google_calendar boolean,
    short_description text,
    task_status integer,
    type smallint,
    appointment_id uuid PRIMARY KEY DEFAULT gen_random_uuid(),
    description text,
    law_text text,
    notes text,
    debtor_name text,
    ref_id uuid,
    priority integer,
    tag integer,
    updated_date timestamp,
    is_unread boolean,
    url text,
    address text,
    hearing_place text,
    casenumber text
);
CREATE TABLE Messages (
    date_created timestamp,
    is_readed boolean,
    message_id uuid NOT NULL,
    object_id uuid,
    object_type smallint,
    title text,
    -- Whose message list a message stands in, and the messages the user deleted.
    user_id uuid,
    is_deleted boolean,
    -- The reminder a procedure registration writes (032 MessageNotifier): its kind, due date and reference.
    type smallint,
    object_date timestamp,
    reference_id text,
    PRIMARY KEY (message_id)
);

-- ===== DataSet family: Assembly ==============================================================
CREATE TABLE Assembly (
    absent_params text,
    assembly_date timestamp,
    assembly_doc_begin timestamp,
    assembly_doc_end timestamp,
    assembly_id uuid NOT NULL,
    assembly_reg_begin timestamp,
    assembly_reg_end timestamp,
    author uuid,
    base_reestr_vote text,
    base_vote text,
    category text,
    deptor_id uuid,
    done boolean,
    gif text,
    incomplete boolean,
    initiators_info text,
    inn text,
    inspection_address boolean,
    is_absentee boolean,
    is_first_assembly boolean,
    is_repeated boolean,
    json text,
    manproc_id uuid,
    manprocID uuid,
    msgInFedresursDate timestamp,
    msgInFedresursNumber text,
    name text,
    post_index text,
    show_in_manager_report boolean,
    type integer,
    -- The meeting's address and note (copied by 004 MoveRItoUD).
    assembly_address text,
    assembly_note text,
    PRIMARY KEY (assembly_id)
);
CREATE TABLE AssemblyRepresentative (
    address text,
    creditor_contact_id uuid,
    custom_status text,
    debtor_id uuid,
    document text,
    manproc_id uuid,
    name text,
    party_name text,
    passport text,
    repr_id uuid NOT NULL,
    status integer DEFAULT 0,
    -- The representative's default flag (copied by 004 MoveRItoUD).
    is_default boolean,
    PRIMARY KEY (repr_id)
);

-- ===== DataSet family: Contact ===============================================================
CREATE TABLE Building (
    address text,
    author uuid,
    building_id uuid NOT NULL,
    building_rest integer,
    building_sum numeric,
    city text,
    fulladdress text,
    manproc_id uuid,
    name text,
    number integer,
    post_index text,
    province text,
    PRIMARY KEY (building_id)
);
CREATE TABLE Worker (
    a_address text,
    city text,
    contact_id uuid,
    date_notification timestamp,
    deptor_id uuid,
    fired boolean,
    firstname text,
    is_member_assembly boolean,
    lastname text,
    middlename text,
    order_date timestamp,
    order_number text,
    position text,
    post_index text,
    region1 text,
    sex boolean,
    worker_id uuid NOT NULL,
    -- A worker's SNILS (032's WorkerDAO writes it beside WorkerBO's rows).
    snils text,
    PRIMARY KEY (worker_id)
);

-- ===== DataSet family: CreditorRegistry ======================================================
-- The creditors' claims registry (read by the GARTARO current-claims, meetings and property parts).
-- One registry entry per creditor and queue of a procedure; claims hang under it, payments under
-- the claims. queue: 1-3 register queues (part 1 secured, 2 unsecured), 4x/50 claims that do not
-- vote, 10/100 builders' claims, 11-15 current (post-petition) claims of queues 1-5.
CREATE TABLE CreditorRegistry (
    registry_id uuid NOT NULL,
    account text,
    address text,
    address_post text,
    author uuid,
    building_id uuid,
    contact_id uuid,
    creditor_bank_bik text,
    creditor_bank_branch_name text,
    creditor_bank_is_structured boolean,
    creditor_bank_korrschet text,
    creditor_bank_name text,
    creditor_bank_requisites text,
    creditor_bank_schet text,
    creditor_no integer,
    date_in timestamp,
    director text,
    is_moved boolean,
    manproc_id uuid,
    move_note text,
    name text,
    note text,
    number_line integer,
    part smallint,
    queue smallint,
    requisites text,
    root_id uuid,
    save_changed_date timestamp,
    -- A registry left out of the creditors' meeting's vote count (OBVEVO.Model.Assembly, JsonDBFactory).
    to_calculation boolean,
    -- The procedure import (104 ImportProcedureController) links imported registry rows in order.
    prev_id uuid,
    next_id uuid,
    -- The creditor's bank personal account (copied by 004 MoveRItoUD).
    creditor_bank_licschet text,
    PRIMARY KEY (registry_id)
);
CREATE TABLE CreditorClaim (
    claim_id uuid NOT NULL,
    about_receiving text,
    author uuid,
    building_id uuid,
    building_info text,
    building_premise_info text,
    building_rest numeric DEFAULT 0,
    building_sum numeric DEFAULT 0,
    canvote boolean DEFAULT true,
    casebook_doc_id uuid,
    claim text,
    claim_date timestamp,
    claim_group_id uuid,
    claim_guid uuid,
    claim_is_note_vote boolean DEFAULT false,
    claim_kdl_id uuid,
    claim_no integer,
    claim_ref_id uuid,
    claim_sum numeric DEFAULT 0,
    comment text,
    commitment text,
    commitment_id uuid,
    contact_id uuid,
    credit_reg boolean,
    creditor_bank_bik text,
    creditor_bank_branch_name text,
    creditor_bank_is_structured text,
    creditor_bank_korrschet text,
    creditor_bank_name text,
    creditor_bank_requisites text,
    creditor_bank_schet text,
    creditor_claim_id uuid,
    creditor_no bigint,
    date_in timestamp,
    date_review_sent timestamp,
    datetime_added timestamp,
    dont_take_in_mass_repayment boolean,
    exclude_date timestamp,
    exclude_reason text,
    include boolean DEFAULT true,
    is_archive boolean DEFAULT false,
    is_claim_statement boolean,
    is_denied boolean,
    is_mortgaged_property boolean DEFAULT false,
    man_proc_team_id uuid,
    manproc_id uuid,
    next_id uuid,
    note text,
    number_line integer,
    part smallint,
    perc_period text,
    perc_rate numeric,
    prev_group_id uuid,
    prev_id uuid,
    queue smallint,
    reason text,
    receipt_date timestamp,
    registry_id uuid,
    rest_annuity_sum numeric,
    review_sent smallint,
    root_id uuid,
    save_changed_date timestamp,
    stated_claim_amount numeric,
    status integer,
    transaction_id uuid,
    votcommon_guid uuid,
    -- A claim's change waiting for the building creditors' meeting (OBVEVO.Model.Assembly, JsonDBFactory).
    has_update boolean,
    PRIMARY KEY (claim_id)
);
CREATE TABLE CreditorClaimHistory (
    hist_id uuid NOT NULL,
    acc_transaction_link text,
    account_transaction_id uuid,
    claim_id uuid,
    comment text,
    date_in timestamp,
    date_paid timestamp,
    link_to_next text,
    next_id uuid,
    note text,
    number_line integer,
    outcome_id uuid,
    percent numeric,
    reg_date timestamp,
    root_id uuid,
    sum_paid numeric DEFAULT 0,
    sum_rest numeric,
    -- The previous repayment record a repayment follows (032 CreditorClaimHistoryMapper, BuildingMassRepaymentBO)
    prev_id uuid,
    PRIMARY KEY (hist_id)
);
CREATE TABLE CreditorClaimPawn (
    claim_id uuid,
    contract text,
    date_in timestamp,
    note text,
    number_line integer,
    pawn_id uuid NOT NULL,
    pawn_sum numeric,
    root_id uuid,
    -- The procedure import (104 ImportProcedureController) links imported pledges in order.
    prev_id uuid,
    next_id uuid,
    PRIMARY KEY (pawn_id)
);
CREATE TABLE ItemListCreditorClaim (
    claim_id uuid,
    item_id uuid
);

-- ===== DataSet family: DataExchange ==========================================================
CREATE TABLE AnalyticsQuery (
    access integer,
    analytics_query_id uuid NOT NULL,
    cache_file text,
    code text,
    date_complete timestamp,
    date_start timestamp,
    inn text,
    name text,
    ogrn text,
    status integer,
    type smallint,
    user_email text,
    PRIMARY KEY (analytics_query_id)
);
CREATE TABLE DataExchange (
    date_exchange_finish timestamp,
    is_use_access_available boolean,
    is_use_data_mart boolean,
    is_use_data_mart_km boolean,
    is_use_data_mart_report boolean,
    is_use_data_mart_rtt boolean,
    manproc_id uuid NOT NULL,
    outcome_source_type integer,
    send_km_for_bidding boolean,
    -- The hash of the file last sent to the data mart for a procedure (DataExchangeBO.UpdateDataMartFileHash).
    datamart_file_hash text,
    -- The last collection of control persons from the service (MimelioControlPersonBO).
    control_person_task_id text,
    control_person_data_hash text,
    control_person_load_date timestamp,
    PRIMARY KEY (manproc_id)
);
CREATE TABLE Manager (
    is_accept_access boolean,
    is_accept_data_mart boolean,
    manager_id uuid NOT NULL,
    a_address text,
    a_city text,
    a_index text,
    a_region text,
    added_documents text,
    analitics_login text,
    analitics_pswd text,
    arbitr_login text,
    arbitr_pass text,
    bank_account_properties_json text,
    c_address text,
    celphone text,
    corresp_address_json text,
    datamart_sro_access_load_date timestamp,
    datamart_sro_email text,
    datamart_sro_has_access text,
    date_birth timestamp,
    declension_id uuid,
    default_post_address integer,
    diploma_number text,
    efir_login text,
    efir_pswd text,
    efir_regnum text,
    elrolor_login text,
    elrolor_pswd text,
    elrolor_regnum text,
    email text,
    email_elk_skb text,
    ensurence_name text,
    ensurence_number text,
    fax text,
    filestorage text,
    firstname text,
    -- The manager's photo, image bytes (JPEG).
    foto_image bytea,
    galtenor_domain text,
    galtenor_email text,
    galtenor_password text,
    h_address text,
    h_address_json text,
    h_city text,
    h_index text,
    h_region text,
    has_elk_skb boolean,
    inn text,
    insurance_json text,
    lastname text,
    member_no text,
    memberof text,
    middlename text,
    need_account_register boolean,
    passport_code text,
    passport_date timestamp,
    passport_given text,
    passport_number text,
    passport_series text,
    phone text,
    phone_elk_skb text,
    place_birth text,
    reception_time_begin timestamp,
    reception_time_end timestamp,
    rsit_login text,
    rsit_password text,
    russian_post_login text,
    russian_post_password text,
    russian_post_token text,
    sex boolean,
    shortsro text,
    sign_image bytea,
    snils text,
    sro_address text,
    sro_address_json text,
    sro_inn text,
    sro_ogrn text,
    -- The manager's account at the post's sending service (109 PacketRequestDAO reads them with every manager) and
    -- the public offers he accepted, as the number 032's RegisterTempDAO writes beside the two flags.
    rpss_api_id text,
    rpss_api_token text,
    is_accept_status smallint,
    PRIMARY KEY (manager_id)
);
CREATE TABLE DataExchangeLog (
    data_exchange_log_id uuid NOT NULL,
    description text,
    filepath text,
    finish_date timestamp,
    is_started_by_timer boolean,
    start_date timestamp,
    user_id uuid,
    PRIMARY KEY (data_exchange_log_id)
);

-- ===== DataSet family: Deptor ================================================================
-- Kinds of claims (commitment_id of a claim); non_voting kinds give no vote at meetings.
CREATE TABLE Commitment (
    commitment_id uuid NOT NULL,
    commitment_name text,
    non_voting boolean DEFAULT false,
    name varchar(255),
    PRIMARY KEY (commitment_id)
);
CREATE TABLE DebtorBankCard (
    account_num text,
    bank_address text,
    bank_name text,
    card_exp_date text,
    card_id uuid NOT NULL,
    card_num text,
    card_status smallint,
    comments text,
    debtor_id uuid,
    is_virtual boolean,
    status_changed_date timestamp,
    transfer_date timestamp,
    PRIMARY KEY (card_id)
);
CREATE TABLE DeptorAccount (
    account text,
    account_contact_id uuid,
    account_form text,
    account_note text,
    account_type integer,
    balance_on_date timestamp,
    blocked_date timestamp,
    category text,
    close_date timestamp,
    deptor_account_id uuid NOT NULL,
    deptor_id uuid,
    id uuid,
    is_active boolean,
    is_blocked boolean,
    is_close boolean,
    open_date timestamp,
    starting_balance double precision,
    -- The new sync_id the procedure import (104 ImportProcedureController) gives a debtor's account.
    sync_id uuid,
    PRIMARY KEY (deptor_account_id)
);
CREATE TABLE DeptorContacts (
    contact_id uuid,
    d_fullname integer,
    d_name text,
    deptor_id uuid
);
CREATE TABLE Deptor (
    deptor_id uuid NOT NULL,
    a_address text,
    a_address2 text,
    account text,
    account_contact_id uuid,
    activity text,
    bank uuid,
    category text,
    celphone text,
    city text,
    city2 text,
    date_birth timestamp,
    date_death timestamp,
    date_dismissal_workers timestamp,
    deceased_info_given_date timestamp,
    deceased_info_number text,
    deceased_info_series text,
    declension_id uuid,
    deregistred boolean,
    egrulexclusiondate timestamp,
    egrulexclusionnumber text,
    email text,
    employer integer,
    fax text,
    first_name text,
    fss_reg text,
    fulladdress text,
    fullname text,
    id_region integer,
    id_region_fact integer,
    ifns_id uuid,
    info text,
    inn text,
    is_confirmed_living_wage boolean,
    is_employable boolean,
    is_pensioner boolean,
    is_receive_living_wage boolean,
    json text,
    kpp text,
    last_name text,
    living_wage_account_group integer,
    living_wage_contact_id uuid,
    living_wage_requisites text,
    middle_name text,
    name text,
    ogrn text,
    okpo text,
    okved integer,
    passport_code text,
    passport_date timestamp,
    passport_given text,
    passport_number text,
    passport_series text,
    personal_documents text,
    pfr_reg text,
    phone text,
    phone_code text,
    place_birth text,
    post_index text,
    post_index2 text,
    previous_fio_list text,
    previous_passport_info text,
    region1 text,
    region2 text,
    securitylevel integer,
    sex boolean,
    snils text,
    sync_id uuid,
    territoryfactor double precision,
    transfer_living_wage_kind integer,
    use_fact_region_for_living_wage boolean,
    -- A debtor whose case is closed (DeptorBO.Close, DeptorBO.GetOpened).
    closed boolean NOT NULL DEFAULT false,
    -- 032 GARTARO.Data.CS: the draft debtor of a procedure registration (RegisterTempDAO.CreateTempDebtor)
    -- and its director (CourtRecordWriter.InsertDebtor; DeptorDS, the debtor form)
    manager_type integer,
    manager_lastname text,
    manager_firstname text,
    manager_middlename text,
    PRIMARY KEY (deptor_id)
);
CREATE TABLE DeptorsDebt (
    ID uuid NOT NULL,
    allow_send_to_mimelio boolean,
    analyse_data text,
    analyse_price text,
    analyse_request_hash text,
    analyse_revision text,
    analyse_url text,
    author uuid,
    bidding_stage_id smallint,
    comment text,
    date_sold timestamp,
    debitor_contact_id uuid,
    debitor_ogrn text,
    DebitorAddress text,
    DebitorName text,
    debt_court text,
    debt_date_reason timestamp,
    debt_document_reason text,
    debt_executive_documents text,
    debt_number_reason text,
    debt_pretenzion text,
    debt_sale text,
    DebtDate timestamp,
    DebtNumber integer,
    debtor_bankruptcy text,
    DebtStatus double precision,
    DebtValue numeric,
    deduct_json text,
    ExactDate timestamp,
    ExactSumm numeric,
    fedresurs_class_json text,
    has_pinned_file boolean,
    has_request boolean,
    in_report boolean,
    inn text,
    is_sale_paid boolean,
    IsExact boolean,
    IsWriteOff boolean,
    item_exclude boolean,
    item_sold boolean,
    manproc_id uuid,
    method_implementation text,
    not_included boolean,
    price_sold numeric,
    reason_for_exclusion text,
    recepient_pro_json text,
    recepients_to_all boolean,
    recepients_to_pro boolean,
    region_code text,
    sold_contract_number text,
    sum_debited numeric,
    sum_exacted numeric,
    sum_repaid_debtor double precision,
    Summ double precision,
    WriteBase text,
    WriteDate timestamp,
    -- A debtor's debt shown on the data mart for the bidding (DeptorDebtsBO.UpdateAtDMForBiddingByItemId).
    at_dm_for_bidding boolean NOT NULL DEFAULT false,
    PRIMARY KEY (ID)
);
CREATE TABLE DeptorsProperty (
    manproc_id uuid,
    PropName text,
    PropNote text,
    PropNumber integer,
    PropOwner text,
    PropPriceBalance numeric,
    PropPriceEstimation numeric,
    PropPricePermanent numeric,
    -- The key of a debtor's property row (DeptorsPropertyBO.GetByID/Delete).
    ID uuid PRIMARY KEY,
    -- The author of third-party property (copied by 004 MoveRItoUD).
    author uuid
);

-- ===== DataSet family: Document ==============================================================
CREATE TABLE CourtDocuments (
    file_path text,
    id uuid NOT NULL,
    manproc_id uuid,
    type smallint,
    -- What the court acts tell (GARTARO.Domain.CourtDocInfo).
    name text,
    publish_date timestamp,
    include_type integer,
    case_number text,
    in_file_storage boolean,
    casebook_doc_id uuid,
    is_claims_saved boolean,
    PRIMARY KEY (id)
);
-- A generated document keeps its file's bytes (compressed when zipped_data).
CREATE TABLE DocumentArchive (
    action_id uuid,
    d_name text,
    date_created timestamp,
    document bytea,
    document_id uuid,
    document_name text,
    id uuid NOT NULL,
    last_updated timestamp,
    manproc_id uuid,
    row_id uuid,
    type smallint,
    zipped_data boolean,
    -- The content of the generation a generated document came from.
    generation_data bytea,
    PRIMARY KEY (id)
);
CREATE TABLE Document (
    blank_id uuid,
    checksumm text,
    copy_file text,
    custom boolean,
    description text,
    document_id uuid NOT NULL,
    elems text,
    extend text,
    fields text,
    mail_type text,
    name text,
    onblank boolean,
    r_addr text,
    r_name text,
    template text,
    type integer,
    -- Templates taken out of the lists, and the system template a user's one was made from.
    excluded boolean,
    ref_document_id uuid,
    PRIMARY KEY (document_id)
);
CREATE TABLE DocumentGroup (
    name text,
    visible boolean,
    -- The groups of documents by their id (10, 13 creditors' meetings, 14, 15 meetings on
    -- buildings, 16 workers', 17 committee; "Бланки" and "Шапки" hold blanks and headers).
    documentgroup_id uuid PRIMARY KEY
);
CREATE TABLE DocumentGroupValues (
    action_id uuid,
    customdoc text,
    document_id uuid,
    documentgroup_id uuid,
    editable text,
    extend text,
    groupname text,
    procedure_id uuid,
    ref_document_id uuid,
    status text,
    template text
);
CREATE TABLE Params (
    document_id uuid,
    name text,
    type integer,
    datasource text,
    dataname text,
    param_id uuid,
    parent_id uuid,
    parent_action_id uuid,
    visible boolean
);

-- ===== DataSet family: Finanaliz =============================================================
CREATE TABLE FinanalizDataNb (
    b1100 numeric,
    b1110 numeric,
    b1120 numeric,
    b1130 numeric,
    b1140 numeric,
    b1150 numeric,
    b1160 numeric,
    b1170 numeric,
    b1180 numeric,
    b1190 numeric,
    b1200 numeric,
    b1210 numeric,
    b1220 numeric,
    b1230 numeric,
    b1240 numeric,
    b1250 numeric,
    b1260 numeric,
    b1300 numeric,
    b1310 numeric,
    b1320 numeric,
    b1340 numeric,
    b1350 numeric,
    b1360 numeric,
    b1370 numeric,
    b1400 numeric,
    b1410 numeric,
    b1420 numeric,
    b1430 numeric,
    b1450 numeric,
    b1500 numeric,
    b1510 numeric,
    b1520 numeric,
    b1530 numeric,
    b1540 numeric,
    b1550 numeric,
    b1600 double precision,
    b1700 double precision,
    b2100 numeric,
    b2110 numeric,
    b2120 numeric,
    b2200 numeric,
    b2210 numeric,
    b2220 numeric,
    b2300 numeric,
    b2310 numeric,
    b2320 numeric,
    b2330 numeric,
    b2340 numeric,
    b2350 numeric,
    b2400 numeric,
    b2410 numeric,
    b2421 numeric,
    b2430 numeric,
    b2450 numeric,
    b2460 numeric,
    b2500 numeric,
    b2510 numeric,
    b2520 numeric,
    b2900 numeric,
    b2910 numeric,
    cr90 text,
    data_id uuid NOT NULL,
    date_pick timestamp,
    finanaliz_id uuid,
    lease text,
    PRIMARY KEY (data_id)
);
CREATE TABLE Finanaliz (
    active boolean,
    author uuid,
    autocompute boolean,
    date_created timestamp,
    date_finish timestamp,
    date_start timestamp,
    finanaliz_id uuid NOT NULL,
    manproc_id uuid,
    name text,
    refinancing_rate double precision,
    step integer,
    unit text,
    PRIMARY KEY (finanaliz_id)
);
CREATE TABLE FinanalizData (
    b110 text,
    b120 integer,
    b130 text,
    b135 text,
    b140 text,
    b145 text,
    b150 text,
    b190 text,
    b210 text,
    b211 text,
    b212 text,
    b213 text,
    b214 text,
    b215 text,
    b216 text,
    b217 text,
    b220 text,
    b230 integer,
    b231 text,
    b240 integer,
    b241 text,
    b250 text,
    b260 text,
    b270 text,
    b290 text,
    b300 text,
    b410 text,
    b411 text,
    b420 text,
    b430 text,
    b431 text,
    b432 text,
    b470 text,
    b490 text,
    b510 text,
    b515 text,
    b520 text,
    b590 text,
    b610 text,
    b620 text,
    b621 text,
    b622 text,
    b623 text,
    b624 text,
    b625 text,
    b630 text,
    b640 text,
    b650 text,
    b660 text,
    b690 text,
    b700 text,
    b940 text,
    b960 text,
    cr90 text,
    data_id uuid NOT NULL,
    date_pick timestamp,
    finanaliz_id uuid,
    lease text,
    r010 text,
    r020 text,
    r029 text,
    r030 text,
    r040 text,
    r050 text,
    r060 text,
    r070 text,
    r080 text,
    r090 text,
    r100 text,
    r120 text,
    r130 text,
    r140 text,
    r141 text,
    r142 text,
    r150 text,
    r190 text,
    r200 text,
    PRIMARY KEY (data_id)
);

-- ===== DataSet family: ItemList ==============================================================
CREATE TABLE ItemGroup (
    g_id uuid,
    group_id uuid NOT NULL,
    group_type integer DEFAULT 0,
    id uuid,
    is_personal_property_group boolean DEFAULT false,
    iscustom boolean DEFAULT false,
    kind integer DEFAULT 0,
    manproc_id uuid,
    name text,
    parent_group_id uuid,
    report_order_by integer,
    showall boolean DEFAULT false,
    -- The author (the procedure import, 104 ImportProcedureController, sets the importing user).
    author uuid,
    PRIMARY KEY (group_id)
);
CREATE TABLE ItemList (
    date_sold timestamp,
    group_id uuid NOT NULL,
    has_pinned_file boolean DEFAULT false,
    inventory_report text,
    is_canceled boolean,
    is_personal boolean DEFAULT false,
    is_write_off boolean DEFAULT false,
    item_deposit boolean DEFAULT false,
    item_exclude boolean DEFAULT false,
    item_id uuid NOT NULL,
    item_number integer,
    item_sold boolean DEFAULT false,
    item_sum double precision,
    json text,
    manproc_id uuid NOT NULL,
    name text,
    price_balance double precision,
    price_estimation double precision,
    price_manager double precision,
    price_permanent double precision,
    price_sold double precision,
    report_string text,
    sold_contract_number text,
    tag integer,
    at_balance boolean DEFAULT false,
    at_dm_for_bidding boolean,
    author uuid,
    bank uuid,
    -- The stage of bidding and the category are numbers (GARTARO.Domain BiddingItemStages, BiddingItemCategories).
    bidding_stage_id integer,
    category_id integer,
    claim_id uuid,
    comment text,
    data_state_id uuid,
    fedresurs_class_json text,
    g_iscustom boolean,
    g_name text,
    inventory_number text,
    is_available boolean DEFAULT true,
    is_sale_paid boolean DEFAULT false,
    made_year integer,
    method_implementation text,
    owned_by_mortgagee boolean DEFAULT false,
    owned_by_price numeric,
    owned_by_reason text,
    quantity double precision,
    reason_for_exclusion text,
    recepient_all boolean,
    recepient_pro boolean,
    recepient_pro_json text,
    region_code text,
    registry_id uuid,
    type6 integer,
    valuta text,
    write_off_date timestamp,
    write_off_reason text,
    PRIMARY KEY (item_id, manproc_id, group_id)
);
CREATE TABLE PersonalItem (
    author uuid,
    item_id uuid NOT NULL,
    json text,
    manproc_id uuid,
    PRIMARY KEY (item_id)
);

-- ===== DataSet family: Mail ==================================================================
CREATE TABLE MailAgreement (
    contact_name text,
    document_name text,
    mail_id uuid NOT NULL,
    mail_number text,
    manproc_id uuid,
    notes text,
    send_date timestamp,
    summ numeric,
    PRIMARY KEY (mail_id)
);
CREATE TABLE MailIn (
    author uuid,
    claim_id uuid,
    code_mark smallint,
    contact_id uuid,
    document_name text,
    evrono boolean,
    has_pinned_file boolean,
    include_report boolean,
    include_report_applications boolean,
    include_report_other_data boolean,
    mail_id uuid NOT NULL,
    mail_number text,
    manproc_id uuid,
    notes text,
    number_reply text,
    out_mail_id uuid,
    receipt_date timestamp,
    reply_id uuid,
    report_string text,
    send_date timestamp,
    send_mail_id uuid,
    sender text,
    type_reply integer,
    -- The contact and document texts and receive date (copied by 004 MoveRItoUD).
    contact_data text,
    document_info text,
    receive_date timestamp,
    PRIMARY KEY (mail_id)
);
CREATE TABLE MailOrder (
    mail_id uuid NOT NULL,
    document_name text,
    document_type integer,
    mail_number text,
    manproc_id uuid,
    notes text,
    original_document_id uuid,
    send_date timestamp,
    PRIMARY KEY (mail_id)
);
-- Agreements, orders and other documents are MailOther rows (document_type 3, 4, 5:
-- DBCommon.MailTypeEnum); the MailAgreement and MailOrder DataSets read them from there.
CREATE TABLE MailOther (
    mail_id uuid NOT NULL,
    author uuid,
    contact_name text,
    document_name text,
    document_type integer,
    mail_number text,
    manproc_id uuid,
    notes text,
    original_document_id uuid,
    send_date timestamp,
    summ numeric,
    has_pinned_file boolean,
    PRIMARY KEY (mail_id)
);
CREATE TABLE MailOut (
    mail_id uuid NOT NULL,
    author uuid,
    comment text,
    contact_id uuid,
    declared_amount numeric,
    declared_value text,
    deleted text,
    document_name text,
    evrono boolean,
    has_pinned_file boolean,
    include_report boolean,
    include_report_applications boolean,
    include_report_other_data boolean,
    inventory_sender text,
    inventory_table text,
    is_list boolean,
    is_return boolean,
    items_count text,
    mail_description_summ numeric,
    mail_number text,
    mail_registry_id uuid,
    mail_weight text,
    manproc_id uuid,
    measure_report_type double precision,
    notes text,
    original_document_id uuid,
    personList_json text,
    post_id uuid,
    post_track_number text,
    receipt_date timestamp,
    reply_id uuid,
    report_string text,
    response_waiting_date timestamp,
    rpss_api_sended text,
    rpss_created text,
    rpss_id text,
    rpss_last_update timestamp,
    rpss_status integer,
    russian_post_comment text,
    russian_post_id text,
    russian_post_shipment_amount numeric,
    send_date timestamp,
    sender text,
    sender_address text,
    transaction_id uuid,
    type_envelope text,
    type_request integer,
    weight integer,
    -- The parent letter, contact and document texts and delivery, reply and reminder dates (as 001's
    -- MailOut updates bind them), which the move of an estate sale into a deceased's-estate procedure
    -- (004 MoveRItoUD) copies server-side.
    parent_id uuid,
    contact_data text,
    document_info text,
    delivery_date timestamp,
    reply_date timestamp,
    remember_date timestamp,
    PRIMARY KEY (mail_id)
);
CREATE TABLE MailRegistry (
    mail_count integer,
    -- The kind of shipment: the number of its category (simple, ordered, first-class letter, simple or ordered parcel).
    mail_type smallint,
    manproc_id uuid,
    no_return integer,
    notes text,
    postoffice_address text,
    postoffice_code text,
    registry_id uuid NOT NULL,
    registry_name text,
    registry_number integer,
    russian_post_batch_amount numeric,
    russian_post_batch_name text,
    russian_post_id text,
    send_date timestamp,
    transaction_id uuid,
    type_envelope text,
    type_notification text,
    type_payment text,
    -- Who made a register of outgoing mail (AccessInspector.SetRowAuthor).
    author uuid,
    -- The register's track number (copied by 004 MoveRItoUD).
    post_track_number text,
    PRIMARY KEY (registry_id)
);

-- ===== DataSet family: Manager ===============================================================
CREATE TABLE Header (
    manager_id uuid NOT NULL,
    document_id uuid,
    dont_use_logo boolean,
    logo text,
    logo_image bytea,
    logo_zoom bigint,
    logo_width bigint,
    logo_height bigint,
    PRIMARY KEY (manager_id)
);
-- The journal of the users' actions (LogsBO, LogsController): who did it, to which record, with which file.
CREATE TABLE Logs (
    act_event text,
    date_change timestamp,
    description text,
    manproc_id uuid,
    name_section text,
    logs_id uuid PRIMARY KEY,
    author uuid,
    name_table text,
    id_record uuid,
    document_id uuid,
    file_path text
);

-- ===== DataSet family: ManagerProcedure ======================================================
CREATE TABLE ManagerProcedure (
    manproc_id uuid NOT NULL,
    accounts_report_au_period_end timestamp,
    accounts_report_au_period_start timestamp,
    appeals text,
    appoint_foundation_court text,
    appointFoundation smallint,
    assembly_builder_date timestamp,
    assembly_date timestamp,
    assembly_id uuid,
    assigned_manager_date timestamp,
    assigned_manager_resolute timestamp,
    attached_report_docs_personal text,
    begin_foundation_court text,
    beginFoundation smallint,
    builder_assembly_id uuid,
    closed boolean,
    comm_assembly_id uuid,
    contact_id uuid,
    deal_json text,
    deceased_foundation smallint,
    deceased_foundation_court text,
    deceased_foundation_date timestamp,
    deceased_resolution_date timestamp,
    declarant_id uuid,
    declarant_name text,
    declaration_date timestamp,
    deptor_id uuid,
    description text,
    efrsb_message_settings_json text,
    ensurence_dop_name text,
    ensurence_dop_number text,
    estimate_data text,
    fedresurs_date timestamp,
    fedresurs_message_json text,
    fedresurs_number text,
    finanaliz_conducting_info text,
    info_about_deposit text,
    inventory_data text,
    is_iomanager boolean,
    json_biddings text,
    judge_name text,
    manager_email text,
    manager_id uuid,
    manager_report_personal_settings text,
    manager_report_settings text,
    managerfee numeric,
    managerfee_date timestamp,
    mask_mail_in text,
    mask_mail_out text,
    measure text,
    newspaper_contact_id uuid,
    newspaper_no text,
    next_session_date timestamp,
    notes text,
    open_proc_court_doc_id uuid,
    owner_contact_id uuid,
    owner_info text,
    poster_no text,
    proc_start_resolute timestamp,
    procedure_continue timestamp,
    procedure_continue_history_json text,
    procedure_finish timestamp,
    procedure_id uuid,
    procedure_start timestamp,
    procedure_status smallint,
    project_group_id integer,
    publication_date timestamp,
    rd_plan_is_approved boolean,
    registry_report_data text,
    registryclose_date timestamp,
    restructuring_plan_json text,
    rosreestr_id uuid,
    subsidiary text,
    suggestion_report text,
    sync_id uuid,
    verdict_def_id text,
    verdict_id text,
    worker_assembly_id uuid,
    -- When the user last switched to a procedure (ManagerProcedureBO.UpdateAMAProcedureSwitchDate;
    -- the closing of long-unused procedures reads it).
    gartaro_procedure_switch_date timestamp,
    -- The date the program closed a procedure (032's deleted-procedures list beside gartaro_procedure_switch_date)
    gartaro_procedure_close_date timestamp,
    -- The financial analysis conclusions of a procedure, one JSON text (032's FA Storage).
    finanaliz_results text,
    -- The list of documents attached to the manager's report (legal entities; JSON list written by its form, read by the report).
    attached_report_docs text,
    -- A procedure's deposit actions are finished, as the deposit form's check box sets it beside info_about_deposit.
    is_deposit_actions_finished boolean,
    -- The Kommersant notice of a procedure: its text and the date it was sent (107 PGKommersantMessagesDAO, 134 rsks bind).
    submit_date timestamp,
    submit_message text,
    PRIMARY KEY (manproc_id)
);
CREATE TABLE ManagerProcedureTeam (
    accreditation text,
    additional_contract text,
    amount numeric,
    category_id uuid,
    contract text,
    contract_payment_date timestamp,
    court_date timestamp,
    description text,
    doc_date timestamp,
    doc_kind text,
    doc_number text,
    expiration_date timestamp,
    expiration_desc text,
    expiration_type integer,
    firstname text,
    founding_source text,
    fullname text,
    inn text,
    is_create_cur_claim boolean,
    is_organization boolean,
    is_terminated boolean,
    lastname text,
    manproc_id uuid,
    middlename text,
    notes text,
    payment_creditors_name text,
    payment_day text,
    payment_info integer,
    payment_on_day_off text,
    payment_type integer,
    queue integer,
    regularity bigint,
    starting_date timestamp,
    team_id uuid NOT NULL,
    terminated_date timestamp,
    termination_agreement text,
    PRIMARY KEY (team_id)
);
-- Stored declensions of names (GARTARO.NameDeclension.Data), JSON of DeclensionFIOInfo by Deptor/Manager.declension_id.
CREATE TABLE NameDeclension (
    declension_id uuid PRIMARY KEY,
    json text
);
CREATE TABLE Suggestion (
    custom boolean,
    id_suggestion uuid PRIMARY KEY,
    suggestion_text text
);

-- ===== DBCommon reference tables: ItemGroup (DBCommon.SystemItemGroups, SystemPersonalItemGroups) =====
-- The system groups of the estate; 00000016-0000001D are also the citizen's property groups.
INSERT INTO ItemGroup (group_id, name, iscustom, is_personal_property_group) VALUES
    ('00000001-0000-0000-0000-000000000000', 'ShowAll', false, false),
    ('00000002-0000-0000-0000-000000000000', 'Здания', false, false),
    ('00000003-0000-0000-0000-000000000000', 'Сооружения', false, false),
    ('00000004-0000-0000-0000-000000000000', 'Транспортные средства', false, false),
    ('00000005-0000-0000-0000-000000000000', 'Машины и оборудование', false, false),
    ('00000006-0000-0000-0000-000000000000', 'Прочие', false, false),
    ('00000007-0000-0000-0000-000000000000', 'Нематериальные активы', false, false),
    ('00000008-0000-0000-0000-000000000000', 'Долгосрочные финансовые вложения', false, false),
    ('00000009-0000-0000-0000-000000000000', 'Запасы', false, false),
    ('0000000a-0000-0000-0000-000000000000', 'Краткосрочные финансовые вложения', false, false),
    ('0000000b-0000-0000-0000-000000000000', 'НДС (Налог на добавленную стоимость)', false, false),
    ('0000000c-0000-0000-0000-000000000000', 'Денежные средства', false, false),
    ('0000000d-0000-0000-0000-000000000000', 'Незавершенное строительство', false, false),
    ('0000000e-0000-0000-0000-000000000000', 'Незавершенное производство', false, false),
    ('0000000f-0000-0000-0000-000000000000', 'Дебиторская задолженность', false, false),
    ('00000010-0000-0000-0000-000000000000', 'Основные средства', false, false),
    ('00000011-0000-0000-0000-000000000000', 'Прочие оборотные активы', false, false),
    ('00000012-0000-0000-0000-000000000000', 'Готовая продукция', false, false),
    ('00000013-0000-0000-0000-000000000000', 'Прочие внеоборотные активы', false, false),
    ('00000014-0000-0000-0000-000000000000', 'Земельный участок', false, false),
    ('00000015-0000-0000-0000-000000000000', 'Изолированное помещение', false, false),
    ('00000016-0000-0000-0000-000000000000', 'Недвижимое имущество', false, true),
    ('00000017-0000-0000-0000-000000000000', 'Движимое имущество', false, true),
    ('00000018-0000-0000-0000-000000000000', 'Денежные средства', false, true),
    ('00000019-0000-0000-0000-000000000000', 'Акции и иное участие в коммерческих организациях', false, true),
    ('0000001a-0000-0000-0000-000000000000', 'Иные ценные бумаги', false, true),
    ('0000001b-0000-0000-0000-000000000000', 'Ценное имущество', false, true),
    ('0000001c-0000-0000-0000-000000000000', 'Дебиторская задолженность', false, true),
    ('0000001d-0000-0000-0000-000000000000', 'Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации', false, true);

-- ===== GARTARO monitoring, EFRSB, procedure status, background tasks, mail marks, task robot =====
-- Tables of the GARTARO parts' own DAOs and DataSets (columns as their SQL and the EfrsbDemandDS
-- schema use them).

-- Completion result of a procedure (064 ProcedureStatusDAO); its status is ManagerProcedure.procedure_status.
CREATE TABLE ManagerProcedureFinish (
    manproc_id uuid PRIMARY KEY,
    court_act text,
    court_date timestamp,
    court_name text,
    resolution_date timestamp,
    release_type text,
    release_text text,
    definition_type text
);

-- EFRSB publications a procedure needs or has (091 EfrsbDemandDAO, GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS).
CREATE TABLE EfrsbDemand (
    id uuid PRIMARY KEY,
    manager_procedure_id uuid,
    item_id uuid,
    debtor_id uuid,
    message_number varchar(50),
    message_date timestamp,
    message_efrsb_identity uuid,
    message_type smallint,
    message_arbitral_decree_type smallint,
    date_need_occurrence timestamp,
    date_estimated timestamp,
    item_type smallint
);

-- Queue of the background-tasks console (090 BackgroundTasksDAO).
CREATE TABLE BackgroundTasks (
    id uuid PRIMARY KEY,
    author_id uuid,
    task_number integer,
    task_date_start timestamp,
    task_date_finish timestamp,
    task_date_last_update timestamp,
    task_planned_completion_time integer,
    task_current_status smallint,
    task_operation_type smallint,
    task_operation_json text,
    task_details_log_json text
);

-- Marks of incoming mail (088 MailMarkDAO): fixed slots that the user names and colours; MailIn.code_mark points at one.
CREATE TABLE MailMark (
    code_number smallint PRIMARY KEY,
    name text,
    color_code text
);
INSERT INTO MailMark (code_number) VALUES (1), (2), (3), (4), (5), (6), (7), (8);

-- Roles of users in project groups (043: groups the current user has no access to).
CREATE TABLE ProjectGroupUserRole (
    project_group_id integer,
    user_id uuid,
    role_id integer
);

-- EFRSB messages loaded for a debtor (126 task robot).
CREATE TABLE ElrolorMessages (
    debtor_id uuid,
    revision integer,
    body text,
    publish_date timestamp,
    message_type text,
    message_number text,
    -- The EFRSB messages loaded for the debtors by their number and what the court decided
    -- (OBVEVO.Domain.Efrsb.FedresursMessageRecord; 026 reads message_guid and arbitral_decree_type).
    message_id serial,
    message_guid uuid,
    arbitral_decree_type smallint,
    decision_type text,
    -- A loaded EFRSB message the data exchange has made its planning task from (ElrolorAppointmentsBO).
    is_processed boolean NOT NULL DEFAULT false
);

-- ===== Debtor's family (GARTARO.Debtor.Main DebtorFamilyDAO) ===============================
-- Spouses, children, other dependents and heirs of a debtor-citizen. relationship: -2 unknown heir,
-- -1 unknown dependent, 0 none, 1 child, 2 spouse; certificates are JSON keyed by certificate kind.
CREATE TABLE debtors_family (
    id                      uuid PRIMARY KEY,
    debtor_id               uuid NOT NULL,
    contact_id              uuid,
    lastname                varchar(50),
    firstname               varchar(50),
    middlename              varchar(50),
    sex                     boolean NOT NULL DEFAULT false,
    inn                     varchar(12),
    snils                   varchar(14),
    post_index              varchar(6),
    region                  varchar(255),
    region_id               smallint,
    city                    varchar(100),
    a_address               varchar(255),
    birth_date              timestamp,
    birth_place             varchar(255),
    passport_serial         varchar(4),
    passport_number         varchar(6),
    passport_given_by       varchar(255),
    passport_given_code     varchar(7),
    passport_given_date     timestamp,
    certificates_json       text,
    marriage_contracts_json text,
    previous_data_json      text,
    relationship            smallint NOT NULL DEFAULT 0,
    is_dependent            boolean NOT NULL DEFAULT false,
    is_heir                 boolean NOT NULL DEFAULT false,
    living_wage_type        smallint,
    no_pay_reason           varchar(255),
    reach_age_notify        smallint,
    request_foundation_type smallint,
    request_foundation_date timestamp
);

-- ===== Manager's quarterly reports (GARTARO.MassReport.Data MassReportDAO) ==================
-- One row per procedure and report period; status holds ReportStatus as its number.
CREATE TABLE Report (
    report_id                   serial PRIMARY KEY,
    manproc_id                  uuid NOT NULL,
    user_id                     uuid,
    period_start_date           timestamp,
    period_end_date             timestamp,
    status                      text,
    stored_date                 timestamp,
    ready_date                  timestamp,
    approve_date                timestamp,
    sent_date                   timestamp,
    creditor_sent_date          timestamp,
    file_name                   text,
    has_manager_sign            boolean NOT NULL DEFAULT false,
    attachments                 text,
    report_date                 timestamp,
    is_added_in_background_task boolean NOT NULL DEFAULT false
);

-- ===== BOs: news, managers, procedures ==================================================
-- The news the program received (NewsBO; news_id is the object_id of its message).
CREATE TABLE News (
    news_id uuid PRIMARY KEY,
    title text,
    content text,
    is_voting boolean
);
-- The debtors a manager has had (ManagerDeptorBO).
CREATE TABLE ManagerDeptor (
    manager_id uuid NOT NULL,
    deptor_id uuid NOT NULL,
    PRIMARY KEY (manager_id, deptor_id)
);
-- The links of a procedure (LinkBO; link_type is OBVEVO.Common.LinkTypes).
CREATE TABLE ProcedureLink (
    manproc_id uuid NOT NULL,
    link_type integer NOT NULL,
    PRIMARY KEY (manproc_id, link_type)
);

-- ===== BOs: documents ===================================================================
-- The parameters of a document template (the parameters themselves stand in Params).
CREATE TABLE DocumentParams (
    document_id uuid NOT NULL,
    param_id uuid NOT NULL,
    parent_id uuid,
    parent_action_id uuid,
    PRIMARY KEY (document_id, param_id)
);
-- The values the parameters took in the documents generated in a procedure's actions.
CREATE TABLE DocumentParamValues (
    value_id uuid PRIMARY KEY,
    manproc_id uuid,
    action_id uuid,
    document_id uuid,
    param_id uuid,
    param_value text,
    generation_date timestamp
);

-- ===== Creditors' statements of current claims (GARTARO.CreditorRegistry ACAPStatementDAO) ===
-- review_sent holds ReviewSentStatuses; the EFRSB notice of a statement is an EfrsbDemand row (item_id).
CREATE TABLE acap_statement (
    id_statement             uuid PRIMARY KEY,
    manproc_id               uuid NOT NULL,
    creditor_name            text,
    creditor_inn             varchar(12),
    creditor_ogrn            varchar(15),
    creditor_is_organization boolean NOT NULL DEFAULT false,
    receipt_date             timestamp,
    reason_doc_name          text,
    reason_doc_number        text,
    reason_doc_date          timestamp,
    stated_claim_amount      numeric(19,4),
    review_sent              smallint NOT NULL DEFAULT 0,
    date_review_sent         timestamp,
    datetime_created         timestamp,
    claim_sum                numeric(19,4) NOT NULL DEFAULT 0
);

-- ===== Subsidiary liability (GARTARO.Subsidiary.Data: control persons, violations, prosecutions) ===
-- A control person is a Contact in a procedure. Inserts leave control_person_id and violation_id
-- to the database, while copying a procedure writes MAX + 1 itself: the default takes the next
-- number after the largest one, so both ways of numbering agree.
CREATE TABLE ControlPerson (
    control_person_id       integer PRIMARY KEY,
    manproc_id              uuid NOT NULL,
    contact_id              uuid,
    snils                   varchar(14),
    birthday                timestamp,
    control_type            text,
    start_control_date      timestamp,
    finish_control_date     timestamp,
    items_data              text,
    control_types_changelog text,
    loaded_info_source      text
);
CREATE FUNCTION ControlPerson_next_id() RETURNS integer LANGUAGE sql
    AS 'SELECT COALESCE(MAX(control_person_id), 0) + 1 FROM ControlPerson';
ALTER TABLE ControlPerson ALTER COLUMN control_person_id SET DEFAULT ControlPerson_next_id();
-- Kinds of violations: number (the prefix of a violation's row number), name, law article.
CREATE TABLE ViolationType (
    violation_type_id integer PRIMARY KEY,
    type_num          varchar(10),
    type_name         text,
    law_article       text
);
INSERT INTO ViolationType (violation_type_id, type_num, type_name, law_article) VALUES
    (1, '1', 'Неподача (несвоевременная подача) заявления должника в арбитражный суд', 'ст. 61.12 Закона о банкротстве'),
    (2, '2', 'Действия (бездействие), из-за которых требования кредиторов не могут быть погашены полностью', 'ст. 61.11 Закона о банкротстве');
CREATE TABLE Violation (
    violation_id      integer PRIMARY KEY,
    manproc_id        uuid NOT NULL,
    violation_type_id integer REFERENCES ViolationType (violation_type_id),
    number_line       integer,
    start_date        timestamp,
    finish_date       timestamp,
    damage_sum        numeric(19,4),
    description       text
);
CREATE FUNCTION Violation_next_id() RETURNS integer LANGUAGE sql
    AS 'SELECT COALESCE(MAX(violation_id), 0) + 1 FROM Violation';
ALTER TABLE Violation ALTER COLUMN violation_id SET DEFAULT Violation_next_id();
-- An application to the court against control persons; the program numbers them itself.
CREATE TABLE Prosecution (
    prosecution_id     integer PRIMARY KEY,
    send_date          timestamp,
    claim_sum          numeric(19,4),
    prosecution_result text,
    jud_act_date       timestamp
);
CREATE TABLE ProsecutionControlPerson (
    prosecution_id    integer NOT NULL REFERENCES Prosecution (prosecution_id) ON DELETE CASCADE,
    control_person_id integer NOT NULL REFERENCES ControlPerson (control_person_id) ON DELETE CASCADE,
    PRIMARY KEY (prosecution_id, control_person_id)
);
CREATE TABLE ProsecutionViolation (
    prosecution_id integer NOT NULL REFERENCES Prosecution (prosecution_id) ON DELETE CASCADE,
    violation_id   integer NOT NULL REFERENCES Violation (violation_id) ON DELETE CASCADE,
    PRIMARY KEY (prosecution_id, violation_id)
);

-- ===== Reply periods of requests (GARTARO.PacketRequest.Data RequestSettingsDAO) ===============
-- request_type holds OBVEVO.Domain.PacketRequest.RequestTypeEnum (as MailOut.type_request does).
CREATE TABLE PacketRequestSettings (
    setting_id    serial PRIMARY KEY,
    request_type  smallint NOT NULL,
    calendar_days smallint NOT NULL DEFAULT 0
);

-- ===== Access functions the program's SQL calls ============================================================
-- IIf(condition, a, b) of the Access dialect, as the packet-request debtor query (PacketRequestDAO) writes it.
CREATE FUNCTION iif(condition boolean, if_true anyelement, if_false anyelement) RETURNS anyelement
    LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN condition THEN if_true ELSE if_false END $$;

-- ===== Filters saved per user ======================================================
-- The lists' filters a user saved (FilterStorageBO: GARTARO.Filters UserFilter, zipped).
CREATE TABLE FilterStorage (
    user_id uuid PRIMARY KEY,
    filters bytea
);

-- The registry's list of the major banks, kept by 032's MajorBankBO (MajorBankTableAdapter).
CREATE TABLE MajorBank (
    major_bank_id integer PRIMARY KEY,
    fullname text,
    shortname text,
    inn text,
    ogrn text,
    okpo text,
    fio text,
    address text,
    address_full text,
    region text,
    bik text
);

-- A debtor's supervisory-authority contact, one per contact type (032 RegulationContactsBO through
-- RegulationContactRepository): the authority's name, address, region, its id at the contact service and INN,
-- and whether the manager allows sending it on.
CREATE TABLE RegulationContact (
    regulation_contact_id uuid PRIMARY KEY,
    contact_id uuid,
    debtor_id uuid,
    contact_type text,
    short_name text,
    address text,
    region_code integer,
    uid text,
    send_allowed boolean,
    inn text
);

-- The creditors of the claims registry, as the registry SQL joins them (Creditor C ON C.contact_id =
-- CR.contact_id; C.name, C.shortname, C.inn, C.ogrn): the contacts, named as the contact book names them.
CREATE VIEW Creditor AS
    SELECT contact_id, concat_ws(' ', lastname, firstname, middlename)::varchar(255) AS name, shortname, inn, ogrn FROM Contact;
-- Project groups and the users' roles in them (032 ProjectGroupDao, RoleDao, ProjectGroupUserRoleDao): a new group's
-- id is read back with lastval(); the roles' ids are their access levels (096 CommandUserRole: 1 superuser ... 5 no access).
CREATE TABLE ProjectGroup (
    project_group_id serial PRIMARY KEY,
    title text,
    description text
);
CREATE TABLE Role (
    role_id integer PRIMARY KEY,
    access_level integer,
    title text,
    description text
);
INSERT INTO Role (role_id, access_level, title) VALUES
    (1, 1, 'Суперпользователь'), (2, 2, 'Руководитель'), (3, 3, 'Сотрудник'), (4, 4, 'Гость'), (5, 5, 'Нет доступа');
-- The work group every procedure and user starts in (ProjectGroupController's group 1; a new user's initial
-- roles are an employee's in it, no access elsewhere).
INSERT INTO ProjectGroup (project_group_id, title) VALUES (1, 'Общая рабочая группа');
SELECT setval(pg_get_serial_sequence('projectgroup', 'project_group_id'), 1);

-- The mass register's rows (032 MassiveRegisterDAO/BO): an item of a procedure with its date and appointment;
-- the type is written empty.
CREATE TABLE MassRegister (
    id uuid NOT NULL PRIMARY KEY,
    date timestamp,
    type text,
    manproc_id uuid,
    appointment text,
    item_id uuid
);

