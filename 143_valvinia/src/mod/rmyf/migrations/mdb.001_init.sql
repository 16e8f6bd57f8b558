create table rmyf_migration (
  MigrationNumber varchar(16) primary key,
  MigrationName varchar(255)
);
create table rmyf_manager (
  id_Manager counter primary key,
  id_ama_Manager guid,
  LastName varchar(255),
  FirstName varchar(255),
  MiddleName varchar(255),
  INN varchar(12)
);
create table rmyf_debtor (
  id_Debtor counter primary key,
  id_ama_Debtor guid,
  LastName varchar(255),
  FirstName varchar(255),
  MiddleName varchar(255),
  INN varchar(12),
  OGRN varchar(15),
  SNILS varchar(14)
);
create table rmyf_bextract (
  id_BExtract counter primary key,
  id_External varchar(255),
  id_Debtor integer,
  id_Manager integer,
  AccountNumber varchar(32),
  DateStart datetime,
  DateFinish datetime,
  TimeCreated datetime,
  TimeLastChange datetime,
  TimeUpdated datetime,
  TimeRequested datetime,
  TimeReceived datetime,
  TimeMarkedAsReceived datetime,
  TimeProcessingStart datetime,
  TimeProcessingFinish datetime,
  ErrorMessage memo,
  Body memo,
  Body_bytes longbinary
);
insert into rmyf_migration (MigrationNumber, MigrationName) values ('001', 'init');
