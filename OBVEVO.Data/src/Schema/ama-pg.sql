-- PostgreSQL schema of the program's database, in its plainest form: the tables the code reads
-- and writes, with the fixed reference rows whose ids DBCommon.GetGuid returns (the enum value is
-- the first group of the id). Create an empty database and run this file in it:
--   createdb ama && psql -d ama -v ON_ERROR_STOP=1 -f OBVEVO.Data/src/Schema/ama-pg.sql
-- Each part of the data layer adds its tables as a section of its own, below the last one.

-- ===== System =====================================================================
-- Key/value settings of the database. VERSION is the database version the program checks
-- (DBCommon.GetDBMasterVersion): a database made from this file is current.
CREATE TABLE SystemTable (
    Key   varchar(50) PRIMARY KEY,
    Value text
);
INSERT INTO SystemTable (Key, Value) VALUES ('VERSION', '6.200.1');

-- ===== Reference: procedure types (DBCommon.ManagerProcedureType) ====================
-- System rows have no parent; a user-defined procedure (custom) points at its system type.
CREATE TABLE ProcedureList (
    procedure_id uuid PRIMARY KEY,
    name         varchar(255),
    shortname    varchar(50),
    readablename varchar(255),
    parent_id    uuid REFERENCES ProcedureList (procedure_id),
    custom       boolean NOT NULL DEFAULT false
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

-- ===== Reference: contact types (DBCommon.ContactType) ===============================
CREATE TABLE ContactType (
    type_id uuid PRIMARY KEY,
    name    varchar(255)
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
    shortname          varchar(255)
);

-- Categories of persons' identity documents and accounts (Contact.passport_id points here).
CREATE TABLE AccountCategory (
    category_id   uuid PRIMARY KEY,
    category_name varchar(255),
    category_type varchar(50)
);

-- Users of the program; the first one authors merged contacts that have no author.
CREATE TABLE UserList (
    user_id uuid PRIMARY KEY,
    sync_id uuid
);

-- ===== Creditors' claims registry (read by the GARTARO current-claims, meetings and property parts) =====
-- One registry entry per creditor and queue of a procedure; claims hang under it, payments under
-- the claims. queue: 1-3 register queues (part 1 secured, 2 unsecured), 4x/50 claims that do not
-- vote, 10/100 builders' claims, 11-15 current (post-petition) claims of queues 1-5.
CREATE TABLE CreditorRegistry (
    registry_id       uuid PRIMARY KEY,
    contact_id        uuid REFERENCES Contact (contact_id),
    manproc_id        uuid,
    building_id       uuid,
    creditor_no       integer,
    number_line       integer,
    queue             smallint,
    part              smallint,
    date_in           timestamp,
    root_id           uuid,
    author            uuid,
    note              text,
    save_changed_date timestamp
);

-- Kinds of claims (commitment_id of a claim); non_voting kinds give no vote at meetings.
CREATE TABLE Commitment (
    commitment_id uuid PRIMARY KEY,
    name          varchar(255),
    non_voting    boolean NOT NULL DEFAULT false
);

-- A claim; a changed claim is a new row (prev_id/next_id, root_id = the first row's claim_id).
CREATE TABLE CreditorClaim (
    claim_id              uuid PRIMARY KEY,
    registry_id           uuid REFERENCES CreditorRegistry (registry_id),
    date_in               timestamp,
    include               boolean NOT NULL DEFAULT true,
    claim_date            timestamp,
    claim_no              integer,
    claim_ref_id          uuid,
    claim_sum             numeric(19,4) NOT NULL DEFAULT 0,
    building_info         text,
    building_sum          numeric(19,4) NOT NULL DEFAULT 0,
    building_rest         numeric(19,4) NOT NULL DEFAULT 0,
    building_premise_info text,
    number_line           integer,
    perc_rate             numeric(19,4),
    perc_period           varchar(50),
    commitment            text,
    claim                 text,
    note                  text,
    reason                text,
    exclude_date          timestamp,
    exclude_reason        text,
    author                uuid,
    root_id               uuid,
    prev_id               uuid,
    next_id               uuid,
    canvote               boolean NOT NULL DEFAULT true,
    status                integer,
    datetime_added        timestamp,
    commitment_id         uuid REFERENCES Commitment (commitment_id),
    claim_group_id        uuid,
    is_archive            boolean NOT NULL DEFAULT false,
    prev_group_id         uuid,
    comment               text,
    receipt_date          timestamp,
    casebook_doc_id       uuid,
    transaction_id        uuid,
    man_proc_team_id      uuid,
    claim_is_note_vote    boolean NOT NULL DEFAULT false,
    save_changed_date     timestamp,
    is_mortgaged_property boolean NOT NULL DEFAULT false
);

-- Payments on a claim; outcome_id is the money transaction that paid it.
CREATE TABLE CreditorClaimHistory (
    hist_id      uuid PRIMARY KEY,
    claim_id     uuid REFERENCES CreditorClaim (claim_id),
    number_line  integer,
    date_in      timestamp,
    date_paid    timestamp,
    comment      text,
    sum_paid     numeric(19,4) NOT NULL DEFAULT 0,
    link_to_next varchar(255),
    outcome_id   uuid
);

-- Money transactions of the procedure, as far as the claim payments read them.
CREATE TABLE AccountTransaction (
    transaction_id       uuid PRIMARY KEY,
    manproc_id           uuid,
    outcome_is_confirmed boolean NOT NULL DEFAULT false
);

-- Creditors' representatives at meetings.
CREATE TABLE AssemblyRepresentative (
    repr_id             uuid PRIMARY KEY,
    manproc_id          uuid,
    debtor_id           uuid,
    creditor_contact_id uuid,
    name                text,
    status              integer NOT NULL DEFAULT 0,
    document            text
);

-- ===== Estate: item groups and items (personal property of a debtor-citizen: is_personal rows) =====
CREATE TABLE ItemGroup (
    group_id                   uuid PRIMARY KEY,
    name                       varchar(255),
    iscustom                   boolean NOT NULL DEFAULT false,
    group_type                 integer NOT NULL DEFAULT 0,
    kind                       integer NOT NULL DEFAULT 0,
    report_order_by            integer,
    showall                    boolean NOT NULL DEFAULT false,
    is_personal_property_group boolean NOT NULL DEFAULT false
);

CREATE TABLE ItemList (
    item_id               uuid PRIMARY KEY,
    manproc_id            uuid,
    group_id              uuid REFERENCES ItemGroup (group_id),
    item_number           integer,
    name                  varchar(255),
    inventory_number      varchar(50),
    made_year             integer,
    quantity              double precision,
    price_balance         double precision,
    price_permanent       double precision,
    price_estimation      double precision,
    price_sold            double precision,
    price_manager         double precision,
    item_exclude          boolean NOT NULL DEFAULT false,
    reason_for_exclusion  text,
    item_deposit          boolean NOT NULL DEFAULT false,
    owned_by_mortgagee    boolean NOT NULL DEFAULT false,
    item_sold             boolean NOT NULL DEFAULT false,
    comment               text,
    claim_id              uuid,
    date_sold             timestamp,
    sold_contract_number  varchar(255),
    item_sum              double precision,
    valuta                varchar(50),
    bank                  uuid,
    type6                 integer,
    is_write_off          boolean NOT NULL DEFAULT false,
    write_off_reason      text,
    write_off_date        timestamp,
    is_available          boolean NOT NULL DEFAULT true,
    at_balance            boolean NOT NULL DEFAULT false,
    author                uuid,
    tag                   integer,
    json                  text,
    has_pinned_file       boolean NOT NULL DEFAULT false,
    is_personal           boolean NOT NULL DEFAULT false,
    report_string         text,
    inventory_report      text,
    method_implementation text,
    is_sale_paid          boolean NOT NULL DEFAULT false
);

-- Items pledged for claims.
CREATE TABLE ItemListCreditorClaim (
    item_id  uuid REFERENCES ItemList (item_id),
    claim_id uuid REFERENCES CreditorClaim (claim_id),
    PRIMARY KEY (item_id, claim_id)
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
