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
