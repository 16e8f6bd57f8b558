create table rmyf_migration (
  MigrationNumber varchar(16) primary key,
  MigrationName varchar(255)
);
create table rmyf_manager (
  id_Manager serial primary key,
  id_ama_Manager uuid,
  LastName varchar(255),
  FirstName varchar(255),
  MiddleName varchar(255),
  INN varchar(12)
);
create table rmyf_debtor (
  id_Debtor serial primary key,
  id_ama_Debtor uuid,
  LastName varchar(255),
  FirstName varchar(255),
  MiddleName varchar(255),
  INN varchar(12),
  OGRN varchar(15),
  SNILS varchar(14)
);
create table rmyf_bextract (
  id_BExtract serial primary key,
  id_External varchar(255),
  id_Debtor integer references rmyf_debtor(id_Debtor),
  id_Manager integer references rmyf_manager(id_Manager),
  AccountNumber varchar(32),
  DateStart timestamp,
  DateFinish timestamp,
  TimeCreated timestamp,
  TimeLastChange timestamp,
  TimeUpdated timestamp,
  TimeRequested timestamp,
  TimeReceived timestamp,
  TimeMarkedAsReceived timestamp,
  TimeProcessingStart timestamp,
  TimeProcessingFinish timestamp,
  ErrorMessage text,
  Body text,
  Body_bytes bytea
);
insert into rmyf_migration (MigrationNumber, MigrationName) values ('001', 'init');
