/*
 * Reads and writes organization, organization-employee, organization-program, program and
 * finance-source rows through the single IDbConnection passed to the constructor. Each public
 * method builds its SQL text with a StringBuilder or a literal, creates a command from that shared
 * connection, attaches the caller's transaction, binds named parameters through DatabaseHelpers
 * and executes. Any exception raised from command creation onward is rethrown as
 * DataMappingException, with a StringTable message and the original as inner exception. Private
 * readers turn result rows into record objects by matching column names against StringTable
 * values. Some statements change shape depending on DatabaseHelpers.IsOleDb or IsPostgres, and the
 * caller keeps ownership of the connection and transaction, which the shown code never opens,
 * commits or closes.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using App.DocumentScanning;
using App.Resources;

namespace Accounting {

  /// <summary>
  /// Класс доступа к данным
  /// </summary>
  internal class DataRepository {

    /// <summary>
    /// Соединение с БД
    /// </summary>
    IDbConnection connection;

    /// <summary>
    /// Идентификатор корневой вершины OrganizationLink, в котором хранится полное наименование организации.
    /// </summary>
    readonly Guid fullNameRootId = new Guid(StringTable.LocalText654());


    /// <summary>
    /// Конструктор
    /// </summary>
    /// <param name="dbCon">Соединение с БД</param>
    public DataRepository(IDbConnection dbCon) {
      // Only the reference is stored, with no null check; a null connection fails at the first
      // CreateCommand call inside a method's try block, so it surfaces as DataMappingException.
      // Before this body runs, the fullNameRootId initializer parses a Guid from a StringTable
      // value, and if that text is not in Guid format the Guid constructor throws FormatException
      // and no instance is created.
      connection = dbCon;
    }

    /// <summary>
    /// Добавить оргструктуру
    /// </summary>
    /// <param name="organization">Объект группы</param>
    public void InsertMember(OrderRecord organization, IDbTransaction transaction) {
      // The statement text is appended piece by piece and then bound by placeholder name. Renaming
      // a placeholder in the text therefore also means renaming the matching AddTypedParameter
      // call below, or the value is not sent under that name. All values come from OrderRecord
      // accessors.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"INSERT INTO account.organization (id,is_group,parent_id,code,abbreviation,create_date,type_code,license_number,license_start_date,license_end_date,bank_details,reg_number);");
      sb.Append(@"INSERT INTO account.organization (");
      sb.Append(@"id,");
      sb.Append(@"organization_id,");
      sb.Append(@"organization_type_id,");
      sb.Append(@"short_name,");
      sb.Append(@"create_date,");
      sb.Append(@"okved,");
      sb.Append(@"okpo,");
      sb.Append(@"current_account,");
      sb.Append(@"bank,");
      sb.Append(@"bik,");
      sb.Append(@"kpp,");
      sb.Append(@"correspondent_account,");
      sb.Append(@"ogrn,");
      sb.Append(@"representative_inn,");
      sb.Append(@"site_url,");
      sb.Append(@"is_actual,");
      sb.Append(@"metadata,");
      sb.Append(@"inn,");
      sb.Append(@"is_dismissed,");
      sb.Append(@"dismissal_date,");
      sb.Append(@"parent_organization_id,");
      sb.Append(@"post_index,");
      sb.Append(@"status)");
      sb.Append(@" VALUES (");
      sb.Append(@":id,");
      sb.Append(@":type_code,");
      sb.Append(@":parent_id,");
      sb.Append(@":abbreviation,");
      sb.Append(@":create_date,");
      sb.Append(@":okved,");
      sb.Append(@":okpo,");
      sb.Append(@":current_account,");
      sb.Append(@":bank,");
      sb.Append(@":bik,");
      sb.Append(@":kpp,");
      sb.Append(@":correspondent_account,");
      sb.Append(@":ogrn,");
      sb.Append(@":representative_inn,");
      sb.Append(@":site_url,");
      sb.Append(@":is_actual,");
      sb.Append(@":metadata,");
      sb.Append(@":inn,");
      sb.Append(@":is_dismissed,");
      sb.Append(@":dismissal_date,");
      sb.Append(@":parent_organization_id,");
      sb.Append(@":post_index,");
      sb.Append(@":status)");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          // Text values go through Truncate with a per-column cap, and optional values (region,
          // reviewer, city, optional, assigned keys) go through DatabaseHelpers.ToDbValue. The
          // remaining values are bound as returned.
          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, organization.ParentKey());
          DatabaseHelpers.AddTypedParameter(cmd, "type_code", DbType.Int32, (int)organization.Detail());
          DatabaseHelpers.AddTypedParameter(cmd, "parent_id", DbType.Guid, organization.Key());
          // Summary is capped at 255 characters, so a 300-character summary is stored as its first
          // 255 characters, and a blank one becomes DBNull.
          DatabaseHelpers.AddTypedParameter(cmd, "abbreviation", DbType.String, Truncate(organization.Summary(), 255));
          DatabaseHelpers.AddTypedParameter(cmd, "create_date", DbType.DateTime, organization.ClosedAt());
          // Notes use a tighter cap of 50 characters: a 70-character note keeps only characters 0
          // to 49.
          DatabaseHelpers.AddTypedParameter(cmd, "okved", DbType.String, Truncate(organization.Notes(), 50));
          DatabaseHelpers.AddTypedParameter(cmd, "okpo", DbType.Currency, organization.Amount());
          DatabaseHelpers.AddTypedParameter(cmd, "current_account", DbType.String, DatabaseHelpers.ToDbValue(organization.Region()));
          DatabaseHelpers.AddTypedParameter(cmd, "bank", DbType.String, Truncate(organization.Reference(), 255));
          DatabaseHelpers.AddTypedParameter(cmd, "bik", DbType.String, Truncate(organization.Title(), 255));
          DatabaseHelpers.AddTypedParameter(cmd, "kpp", DbType.String, Truncate(organization.Description(), 255));
          DatabaseHelpers.AddTypedParameter(cmd, "correspondent_account", DbType.Boolean, organization.IsFinal());
          DatabaseHelpers.AddTypedParameter(cmd, "ogrn", DbType.Boolean, organization.IsActive());
          DatabaseHelpers.AddTypedParameter(cmd, "representative_inn", DbType.Guid, DatabaseHelpers.ToDbValue(organization.ReviewerKey()));
          DatabaseHelpers.AddTypedParameter(cmd, "site_url", DbType.String, DatabaseHelpers.ToDbValue(organization.City()));
          DatabaseHelpers.AddTypedParameter(cmd, "is_actual", DbType.Guid, DatabaseHelpers.ToDbValue(organization.OptionalKey()));
          DatabaseHelpers.AddTypedParameter(cmd, "metadata", DbType.DateTime, organization.CreatedAt());
          DatabaseHelpers.AddTypedParameter(cmd, "inn", DbType.DateTime, organization.ModifiedAt());
          DatabaseHelpers.AddTypedParameter(cmd, "is_dismissed", DbType.DateTime, organization.ApprovedAt());
          DatabaseHelpers.AddTypedParameter(cmd, "dismissal_date", DbType.Guid, DatabaseHelpers.ToDbValue(organization.AssignedKey()));
          DatabaseHelpers.AddTypedParameter(cmd, "parent_organization_id", DbType.Boolean, organization.IsArchived());
          // Country has the smallest cap, 12. For example, the 18-character "Northern Province "
          // is cut to "Northern Pro" after Substring(0, 12).
          DatabaseHelpers.AddTypedParameter(cmd, "post_index", DbType.String, Truncate(organization.Country(), 12));

          // Runs inside the caller's transaction. The affected-row count is discarded, so an
          // insert that writes nothing is not reported here.
          cmd.ExecuteNonQuery();
        }
      } catch (Exception ex) {
        // Wrapping every failure in one exception type lets callers catch DataMappingException
        // alone, while the provider error stays available as InnerException.
        throw new DataMappingException(StringTable.CUr(), ex);
      }
    }


    /// <summary>
    /// Обрезать
    /// </summary>
    /// <param name="str">Строка</param>
    /// <param name="lenghth">Максимальная длина</param>
    /// <returns></returns>
    private object Truncate(string str, int lenghth) {
      // Null, empty and whitespace-only strings all map to DBNull.Value, so the column receives
      // SQL NULL rather than an empty or blank string. The return type is object so that one
      // method can hand either a string or DBNull to AddTypedParameter.
      if (String.IsNullOrWhiteSpace(str)) {
        return DBNull.Value;
      }
      // A string at or under the limit is returned as-is. With limit 12, both "Moscow" (6) and a
      // 12-character value pass through unchanged.
      if (str.Length <= lenghth) {
        return str;
      }
      // Longer strings keep their first lenghth characters: ("abcdef", 4) gives "abcd". Callers in
      // this class pass 12, 50 or 255; a negative limit with a non-blank string would make
      // Substring throw ArgumentOutOfRangeException.
      return str.Substring(0, lenghth);
    }


    /// <summary>
    /// Получить внутренний ключ подразделения
    /// </summary>
    /// <param name="organizationId">Id организации</param>
    /// <param name="typeCode">Код типа</param>
    /// <param name="parentId">Id родителя</param>
    /// <returns></returns>
    public Guid? FindIdentifier(Guid organizationId, int typeCode, Guid parentId, IDbTransaction transaction) {
      // Looks up the id of the first organization row whose organization_id and parent_id match.
      // Because of LIMIT 1, when several rows match, only one id comes back and the SQL gives no
      // ordering to choose which.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"SELECT id");
      sb.Append(@" FROM account.organization");
      sb.Append(@" WHERE organization_id = :organization_id AND parent_id = :parent_id LIMIT 1");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "organization_id", DbType.Guid, organizationId);
          DatabaseHelpers.AddTypedParameter(cmd, "organization_type_id", DbType.Int16, typeCode);
          // This parameter's name is read from StringTable rather than written as a literal,
          // unlike the two bindings above it.
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.LocalText649(), DbType.Guid, parentId);

          // ExecuteScalar yields null when no row matches and DBNull when the matched id column is
          // NULL, and both cases return null to the caller. The unboxing cast requires the
          // provider to return a boxed Guid.
          var res = cmd.ExecuteScalar();
          if (res != null && res != DBNull.Value) {
            return (Guid)res;
          }
          return null;
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CUs(), ex);
      }
    }


    /// <summary>
    /// Проверка существования подразделения с вышестоящим
    /// </summary>
    /// <param name="typeCode">Код типа (0 - если проверяем lvl = 0)</param>
    /// <param name="organizationId">Id проверяемой оргструктуры</param>
    /// <returns></returns>
    public int MergeRecord(int typeCode, Guid organizationId, IDbTransaction transaction) {
      // Counts organization rows that have both the given type and the given id, so the result is
      // effectively 0 or 1 when id is unique. Callers can treat a non-zero result as "exists".
      StringBuilder sb = new StringBuilder();
      // The aggregate spelling at the start of the query depends on the connection kind and is
      // checked on every call. The WHERE clause appended after it is shared by both branches.
      if (DatabaseHelpers.IsOleDb(connection)) {
        sb.Append(@" SELECT COUNT(o.id) as count FROM account.organization o");
      } else {
        sb.Append(@"SELECT COUNTif(o.id) as count FROM account.organization o");
      }
      sb.Append(@" WHERE o.organization_type_id = :organization_type_id AND o.id = :id");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "organization_type_id", DbType.Int16, typeCode);
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.LocalText649(), DbType.Guid, organizationId);

          // The (int) cast is an unboxing conversion, so it only succeeds when the provider
          // returns a boxed Int32. Any other numeric type throws InvalidCastException, which
          // leaves this method as DataMappingException.
          var ret = cmd.ExecuteScalar();
          if (ret != null && ret != DBNull.Value) {
            return (int)ret;
          }
          // No row, or a NULL count, is reported as 0.
          return 0;
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CUu(), ex);
      }
    }

    /// <summary>
    /// Добавить оргструктуру сотрудника
    /// </summary>
    /// <param name="employeesS">Объект оргструктуры сотрудника</param>
    public void InsertLedger(ShipmentRecord employeesS, IDbTransaction transaction) {
      // Values come from ShipmentRecord accessors. Only TrackingCode goes through ToDbValue, and
      // the tokens, date and the two Int16 values are bound as returned.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"INSERT INTO account.organization_employee (id, employee_id,create_date, type_code, organization_id, passport, certificate_series);");
      // The second statement's target text is chosen per connection kind on every call. The VALUES
      // clause appended afterwards is the same for both branches.
      if (DatabaseHelpers.IsOleDb(connection)) {
        sb.Append(@" INSERT INTO account.organization_employee (id,. employee_id, create_date,type_code, organization_id, passport, certificate_series);");
      } else {
        sb.Append(@" INSERT INTO account.organization (id, organization_id, employee_id, start_date, organization_type_id, parent_organization_id, job_title_id, department, specialty)");
      }
      sb.Append(@" VALUES (:id, :employee_id, :start_date, :organization_type_id, :parent_organization_id, :job_title_id, :department, :specialty)");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, employeesS.OriginToken());
          DatabaseHelpers.AddTypedParameter(cmd, "employee_id", DbType.Guid, employeesS.ShipmentToken());
          DatabaseHelpers.AddTypedParameter(cmd, "start_date", DbType.Date, employeesS.DispatchedAt());
          DatabaseHelpers.AddTypedParameter(cmd, "organization_type_id", DbType.Int16, employeesS.Packages());
          DatabaseHelpers.AddTypedParameter(cmd, "parent_organization_id", DbType.Int16, employeesS.Priority());
          DatabaseHelpers.AddTypedParameter(cmd, "job_title_id", DbType.Guid, employeesS.DestinationToken());
          // This parameter name, like several others in this class, comes from StringTable instead
          // of a literal.
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.LocalText649(), DbType.Guid, employeesS.CarrierToken());
          DatabaseHelpers.AddTypedParameter(cmd, "specialty", DbType.String, DatabaseHelpers.ToDbValue(employeesS.TrackingCode()));

          cmd.ExecuteNonQuery();
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CUy(), ex);
      }
    }

    /// <summary>
    /// Получить количество потомков подразделения
    /// </summary>
    /// <param name="organizationId">Id оргструктуры</param>
    /// <param name="typeCode">Код типа</param>
    /// <returns></returns>
    public int CountForOwner(Guid organizationId, int typeCode, IDbTransaction transaction) {
      // A single SELECT adds two scalar subqueries: child rows in organization whose parent_id is
      // the given id, plus rows in organization_employee linked to it, both filtered by type. For
      // example, 3 matching child organizations and 2 matching employees give 5.
      string cmdText = @"SELECT (SELECT COUNT(*) AS Expr1 FROM account.organization AS o WHERE (parent_id = :organization_id) AND (type = :type)) AS Count1 + (SELECT COUNT(*) AS Expr1 FROM account.organization_employee AS oe WHERE (organization_id = :organization_id) AND (type = :type)) AS Sum1";
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = cmdText;

          cmd.Transaction = transaction;
          // Both values are bound with DatabaseHelpers.AddParameter, which takes no DbType
          // argument, unlike the AddTypedParameter calls used elsewhere in this class.
          DatabaseHelpers.AddParameter(cmd, StringTable.LocalText649(), organizationId);
          DatabaseHelpers.AddParameter(cmd, "type", typeCode);

          // No result or a NULL sum returns 0; otherwise the scalar must be a boxed Int32 for the
          // cast to succeed.
          var ret = cmd.ExecuteScalar();
          if (ret != null && ret != DBNull.Value) {
            return (int)ret;
          }
          return 0;
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CUz(), ex);
      }
    }

    /// <summary>
    /// Добавить организацию
    /// </summary>
    /// <param name="organization">Данные оргструктуры</param>
    public void InsertBooking(InvoiceRecord organization, IDbTransaction transaction) {
      // The table name has no schema prefix, so it resolves through the connection's default
      // schema. The other statements name account explicitly. Values are taken from InvoiceRecord
      // accessors.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"INSERT INTO organization (id, lvl, is_sms, mail_index, mail_address, type, short_name, full_name, manager_post, manager_fio, inn, ogrn, okved, okpo, kpp, bik, bank, correspondent_account, current_account, charter)");
      sb.Append(@" VALUES (:id, :lvl, :is_sms, :mail_index, :mail_address, :type, :short_name, :full_name, :manager_post, :manager_fio, :inn, :ogrn, :okved, :okpo, :kpp, :bik, :bank, :correspondent_account, :current_account, :charter)");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, organization.SecondaryToken());
          DatabaseHelpers.AddTypedParameter(cmd, "lvl", DbType.DateTime, organization.DueAt());
          DatabaseHelpers.AddTypedParameter(cmd, "is_sms", DbType.Boolean, organization.IsPaid());
          DatabaseHelpers.AddTypedParameter(cmd, "mail_index", DbType.DateTime, organization.IssuedAt());
          DatabaseHelpers.AddTypedParameter(cmd, "mail_address", DbType.Currency, organization.Total());
          DatabaseHelpers.AddTypedParameter(cmd, "type", DbType.Guid, organization.BatchToken());
          DatabaseHelpers.AddTypedParameter(cmd, "short_name", DbType.Guid, organization.Token());
          // Number and Currency are strings passed through ToDbValue without Truncate, so no
          // length cap is applied here.
          DatabaseHelpers.AddTypedParameter(cmd, "full_name", DbType.String, DatabaseHelpers.ToDbValue(organization.Number()));
          DatabaseHelpers.AddTypedParameter(cmd, "manager_post", DbType.String, DatabaseHelpers.ToDbValue(organization.Currency()));
          DatabaseHelpers.AddTypedParameter(cmd, "manager_fio", DbType.Int64, organization.Sequence());
          DatabaseHelpers.AddTypedParameter(cmd, "inn", DbType.DateTime, organization.ReceivedAt());
          DatabaseHelpers.AddTypedParameter(cmd, "ogrn", DbType.Guid, DatabaseHelpers.ToDbValue(organization.LinkedToken()));
          DatabaseHelpers.AddTypedParameter(cmd, "okved", DbType.Guid, DatabaseHelpers.ToDbValue(organization.OverrideToken()));

          cmd.ExecuteNonQuery();
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.Cug(), ex);
      }
    }

    /// <summary>
    /// Inserts one organization_program row built from a PaymentRecord. Despite the method name,
    /// the statement is an INSERT, so each call adds a row rather than changing an existing one.
    /// </summary>
    public void UpdateAssignment(PaymentRecord src, IDbTransaction transaction) {
      StringBuilder sb = new StringBuilder();
      sb.Append(@"INSERT INTO account.organization_program");
      sb.Append(@" (");
      sb.Append(@"id,");
      sb.Append(@"program_id,");
      // The third and fourth column names depend on IsPostgres: start_date and accept_date there,
      // change_date and registration_date otherwise. The placeholders stay :start_date and
      // :accept_date in both cases, so the parameter bindings below serve either database
      // unchanged.
      if (DatabaseHelpers.IsPostgres(connection)) {
        sb.Append(@"start_date,");
      } else {
        sb.Append(@"change_date,");
      }
      if (DatabaseHelpers.IsPostgres(connection)) {
        sb.Append(@"accept_date,");
      } else {
        sb.Append(@"registration_date,");
      }
      sb.Append(@"registration_number,");
      sb.Append(@"expired_date,");
      sb.Append(@"accepter_number,");
      sb.Append(@"accept_name,");
      sb.Append(@"key_expired_date,");
      sb.Append(@"organization_id,");
      sb.Append(@"status");
      sb.Append(@") VALUES (");
      sb.Append(@":id,");
      sb.Append(@":program_id,");
      sb.Append(@":start_date,");
      sb.Append(@":accept_date,");
      sb.Append(@":registration_number,");
      sb.Append(@":expired_date,");
      sb.Append(@":accepter_number,");
      sb.Append(@":accept_name,");
      sb.Append(@":key_expired_date,");
      sb.Append(@":organization_id,");
      sb.Append(@":status");
      sb.Append(@")");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          // Optional values (Gateway, AuthCode, Channel, ChainToken) go through ToDbValue, while
          // the tokens, dates and amounts are bound directly.
          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, src.PaymentToken());
          DatabaseHelpers.AddTypedParameter(cmd, "program_id", DbType.Guid, src.PayerToken());
          DatabaseHelpers.AddTypedParameter(cmd, "start_date", DbType.Date, src.PaidAt());
          DatabaseHelpers.AddTypedParameter(cmd, "accept_date", DbType.Date, src.SettledAt());
          DatabaseHelpers.AddTypedParameter(cmd, "registration_number", DbType.String, DatabaseHelpers.ToDbValue(src.Gateway()));
          DatabaseHelpers.AddTypedParameter(cmd, "expired_date", DbType.Currency, src.GrossAmount());
          DatabaseHelpers.AddTypedParameter(cmd, "accepter_number", DbType.String, DatabaseHelpers.ToDbValue(src.AuthCode()));
          DatabaseHelpers.AddTypedParameter(cmd, "accept_name", DbType.Currency, src.Refunded());
          DatabaseHelpers.AddTypedParameter(cmd, "key_expired_date", DbType.String, DatabaseHelpers.ToDbValue(src.Channel()));
          DatabaseHelpers.AddTypedParameter(cmd, "job_title_id", DbType.Guid, src.ReceiptToken());
          DatabaseHelpers.AddTypedParameter(cmd, "organization_id", DbType.Guid, DatabaseHelpers.ToDbValue(src.ChainToken()));
          DatabaseHelpers.AddTypedParameter(cmd, "status", DbType.Int32, src.Attempts());

          // Here the transaction is attached after binding. The only order that matters is that it
          // is set before ExecuteNonQuery.
          cmd.Transaction = transaction;
          cmd.ExecuteNonQuery();
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.Cuo(), ex);
      }
    }
    /// <summary>
    /// Привязать организацию к полномочиям
    /// </summary>
    /// <param name="programId">Id полномочия</param>
    /// <param name="organizationId">Id организации</param>
    public void DeleteLink(Guid programId, Guid organizationId, IDbTransaction transaction) {
      // Points the program row with id programId at organizationId by writing that id into its
      // organization_id column. The row itself is kept. The statement uses the ALTER TABLE …
      // UPDATE form rather than a plain UPDATE.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"ALTER TABLE program UPDATE organization_id = :organization_id WHERE id = :id");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          DatabaseHelpers.AddTypedParameter(cmd, "organization_id", DbType.Guid, organizationId);
          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, programId);
          cmd.Transaction = transaction;
          cmd.ExecuteNonQuery();
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.Cuq(), ex);
      }
    }

    /// <summary>
    /// Получить максимальную сумму источников финансирования
    /// </summary>
    /// <param name="programId">Id полномочий</param>
    /// <returns></returns>
    public decimal? GetAbsoluteBalance(Guid programId, IDbTransaction transaction) {
      // Takes the largest amount among the finance_source rows of one program. GROUP BY program_id
      // together with the equality filter yields at most one group.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"SELECT max(amount) FROM finance_source WHERE program_id = :program_id GROUP BY program_id");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "program_id", DbType.Guid, programId);
          var res = cmd.ExecuteScalar();
          // When no rows match, ExecuteScalar gives null and the method returns null. Otherwise it
          // returns the absolute value of the maximum, so amounts −500 and −150 give max −150 and
          // a result of 150, not 500.
          if (res != null && res != DBNull.Value) {
            return Math.Abs((decimal)res);
          }
          return null;
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.Cur(), ex);
      }
    }

    /// <summary>
    /// Обновление информации об организации
    /// </summary>
    /// <param name="organization">Объект группы</param>
    public void UpdateMember(OrderRecord organization, IDbTransaction transaction) {
      // Overwrites the listed columns of one account.organization row, with values from the same
      // OrderRecord accessors InsertMember reads.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"UPDATE account.organization SET");
      sb.Append(@" abbreviation = :abbreviation");
      sb.Append(@" ,organization_type_id = :organization_type_id");
      sb.Append(@" ,type_code = :type_code");
      sb.Append(@" ,okved = :okved");
      sb.Append(@" ,okpo = :okpo");
      sb.Append(@" ,current_account = :current_account");
      sb.Append(@" ,bank = :bank");
      sb.Append(@" ,bik = :bik");
      sb.Append(@" ,kpp = :kpp");
      sb.Append(@" ,correspondent_account = :correspondent_account");
      sb.Append(@" ,ogrn = :ogrn");
      sb.Append(@" ,inn = :inn");
      sb.Append(@" ,representative_inn = :representative_inn");
      sb.Append(@" ,metadata = :metadata");
      sb.Append(@" ,is_actual = :is_actual");
      sb.Append(@" ,is_dismissed = :is_dismissed");
      sb.Append(@" ,dismissal_date = :dismissal_date");
      sb.Append(@" ,parent_organization_id = :parent_organization_id");
      sb.Append(@" ,post_index  = :post_index");
      sb.Append(@" ,status = :status");
      sb.Append(@" WHERE id=:id");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          // String values keep the same Truncate caps as InsertMember (50 for notes, 255 for
          // summary), so an insert and a later update store identical text for the same record.
          DatabaseHelpers.AddTypedParameter(cmd, "ogrn", DbType.Boolean, organization.IsActive());
          DatabaseHelpers.AddTypedParameter(cmd, "parent_organization_id", DbType.Boolean, organization.IsArchived());
          DatabaseHelpers.AddTypedParameter(cmd, "is_dismissed", DbType.DateTime, organization.ApprovedAt());
          DatabaseHelpers.AddTypedParameter(cmd, "create_date", DbType.DateTime, organization.ClosedAt());
          DatabaseHelpers.AddTypedParameter(cmd, "okved", DbType.String, Truncate(organization.Notes(), 50));
          DatabaseHelpers.AddTypedParameter(cmd, "abbreviation", DbType.String, Truncate(organization.Summary(), 255));
          DatabaseHelpers.AddTypedParameter(cmd, "metadata", DbType.DateTime, organization.CreatedAt());
          DatabaseHelpers.AddTypedParameter(cmd, "inn", DbType.DateTime, organization.ModifiedAt());
          // The row is located by organization.ParentKey(), the same accessor InsertMember binds
          // to id, so an update targets the row created from the same record. If no row has that
          // id, the UPDATE changes nothing and no error is raised.
          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, organization.ParentKey());

          cmd.ExecuteNonQuery();
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CuW(), ex);
      }
    }

    /// <summary>
    /// Проверить или указанная организация является родителем организации
    /// </summary>
    /// <param name="childOrganizationId">Id проверяемой организации</param>
    /// <param name="parentOrganizationId">Id родительской организации</param>
    /// <returns></returns>
    public bool DeleteSince(Guid childOrganizationId, Guid parentOrganizationId, DateTime dt, IDbTransaction transaction) {
      // Builds a one-row probe that selects a constant, filtered by parent, child and a
      // create_date upper bound (rows created on or before dt), limited to one row.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"SELECT ");
      sb.Append(@" 0");
      sb.Append(@" FROM account.organization o");
      sb.Append(@" WHERE o.parent_id = :parent_id AND o.id == :childOrganizationId");
      sb.Append(@" PREWHERE o.create_date  <= :create_date");
      sb.Append(@" LIMIT 1 ");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "create_date", DbType.DateTime, dt);
          DatabaseHelpers.AddTypedParameter(cmd, "parent_id", DbType.Guid, childOrganizationId);
          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, parentOrganizationId);

          // The method returns true only when ExecuteNonQuery reports a count above zero. The
          // selected row itself is never read.
          return cmd.ExecuteNonQuery() > 0;
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CuY(), ex);
      }
    }
    /// <summary>
    /// Получить список полномочий указанной оргструктуры
    /// </summary>
    /// <param name="organizationId">Id оргструктуры</param>
    /// <returns></returns>
    public IEnumerable<Guid> ListIds(Guid organizationId, IDbTransaction transaction) {
      // Collects the program_id of every organization_program row linked to the organization. When
      // nothing matches, the result is an empty list, not null.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"SELECT program_id");
      sb.Append(@" FROM account.organization_program");
      sb.Append(@" WHERE organization_id = :organization_id");
      List<Guid> ret = new List<Guid>();
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "organization_id", DbType.Guid, organizationId);

          using (var reader = cmd.ExecuteReader()) {
            while (reader.Read()) {
              // GetGuid(0) reads the single selected column. A NULL program_id would make it
              // throw, and that ends the call as DataMappingException.
              ret.Add(reader.GetGuid(0));
            }
          }
        }
        // The list is fully built before returning, so the reader and command are already disposed
        // when the caller enumerates it.
        return ret;
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.Cuz(), ex);
      }
    }

    /// <summary>
    /// Загрузить все полномочия указанной оргструктуры
    /// </summary>
    /// <param name="organizationId">Ключь организации</param>
    /// <returns></returns>
    public IEnumerable<PaymentRecord> ListAssignments(Guid organizationId, IDbTransaction transaction) {
      // Selects eleven named columns from organization_program and turns each row into a
      // PaymentRecord via ReadPayment. Returns an empty list when the organization has no rows.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"SELECT ");
      sb.Append(@" id,");
      sb.Append(@" program_id,");
      sb.Append(@" start_date,");
      sb.Append(@" accept_date,");
      sb.Append(@" registration_number,");
      sb.Append(@" expired_date,");
      sb.Append(@" accepter_number,");
      sb.Append(@" accept_name,");
      sb.Append(@" key_expired_date,");
      sb.Append(@" organization_id,");
      sb.Append(@" status");

      sb.Append(@" FROM account.organization_program");
      sb.Append(@" WHERE organization_id = :organization_id");
      List<PaymentRecord> ret = new List<PaymentRecord>();
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "organization_id", DbType.Guid, organizationId);

          using (var reader = cmd.ExecuteReader()) {
            while (reader.Read()) {
              PaymentRecord src = ReadPayment(reader);
              ret.Add(src);
            }
          }
        }
        return ret;
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CVa(), ex);
      }
    }

    /// <summary>
    /// Maps one row by column name, not position. Each non-NULL column's name is compared (ordinal,
    /// case-sensitive ==) with StringTable values and routed to the first matching setter.
    /// Unmatched columns are ignored, and NULL columns are skipped, leaving that property at the
    /// PaymentRecord constructor's value.
    /// </summary>
    private PaymentRecord ReadPayment(System.Data.IDataReader reader) {
      PaymentRecord src = new PaymentRecord();
      for (int i = 0; i < reader.FieldCount; i++) {
        if (!reader.IsDBNull(i)) {
          string fn = reader.GetName(i);
          if (fn == StringTable.aHu()) {
            src.SetPaymentToken(reader.GetGuid(i));
          } else if (fn == StringTable.LocalText696()) {
            src.SetPayerToken(reader.GetGuid(i));
          } else if (fn == StringTable.aHU()) {
            // Optional tokens are wrapped in Guid? before the setter. Required tokens above are
            // passed as plain Guid.
            src.SetChainToken(new Guid?(reader.GetGuid(i)));
          } else if (fn == StringTable.azP()) {
            // Typed getters such as GetInt32 and GetDecimal require the column's provider type to
            // match. A mismatch throws, and because this runs inside the caller's try block it
            // surfaces as that caller's DataMappingException.
            src.SetAttempts(reader.GetInt32(i));
          } else if (fn == StringTable.LocalText700()) {
            src.SetPaidAt(reader.GetDateTime(i));
          } else if (fn == StringTable.bIu()) {
            src.SetSettledAt(reader.GetDateTime(i));
          } else if (fn == StringTable.aGJ()) {
            src.SetGateway(reader.GetString(i));
          } else if (fn == StringTable.bIU()) {
            src.SetGrossAmount(reader.GetDecimal(i));
          } else if (fn == StringTable.azq()) {
            src.SetAuthCode(reader.GetString(i));
          } else if (fn == StringTable.bkz()) {
            src.SetFee(reader.GetDecimal(i));
          } else if (fn == StringTable.CVB()) {
            src.SetRefunded(reader.GetDecimal(i));
          } else if (fn == StringTable.CVb()) {
            src.SetChannel(reader.GetString(i));
          } else if (fn == StringTable.aHX()) {
            src.SetReceiptToken(reader.GetGuid(i));
          }
        }
      }
      return src;
    }

    /// <summary>
    /// The inverse of ListIds: returns the organization_id of every organization_program row linked
    /// to one program, or an empty list when none exist.
    /// </summary>
    public IEnumerable<Guid> ListRelatedIds(Guid programId, IDbTransaction transaction) {
      StringBuilder sb = new StringBuilder();
      sb.Append(@"SELECT organization_id");
      sb.Append(@" FROM account.organization_program");
      sb.Append(@" WHERE program_id = :program_id");
      List<Guid> ret = new List<Guid>();
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "program_id", DbType.Guid, programId);

          using (var reader = cmd.ExecuteReader()) {
            while (reader.Read()) {
              ret.Add(reader.GetGuid(0));
            }
          }
        }
        return ret;
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CVc(), ex);
      }
    }

    /// <summary>
    /// Sets expired_date on the organization_program row with the given id. Both values are bound
    /// through AddParameter without an explicit DbType.
    /// </summary>
    public void UpdateDate(Guid existingProgramId, DateTime dt, IDbTransaction transaction) {
      StringBuilder sb = new StringBuilder();
      sb.Append(@"ALTER TABLE account.organization_program");
      sb.Append(@" UPDATE expired_date = :expired_date WHERE id=:id");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          DatabaseHelpers.AddParameter(cmd, "expired_date", dt);
          DatabaseHelpers.AddParameter(cmd, "id", existingProgramId);
          cmd.Transaction = transaction;
          cmd.ExecuteNonQuery();
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CVe(), ex);
      }
    }

    /// <summary>
    /// Добавить данные клиента
    /// </summary>
    /// <param name="customer">Данные клиента</param>
    public void InsertProfile(CustomerRecord customer, IDbTransaction transaction) {
      // Both the statement text and the parameter names are assembled entirely from StringTable
      // values, so their exact form lives there. Eight pieces are concatenated with no separators
      // added here, so any spacing must be inside those values.
      StringBuilder sb = new StringBuilder();
      sb.Append(StringTable.CVF());
      sb.Append(StringTable.CVf());
      sb.Append(StringTable.CVG());
      sb.Append(StringTable.CVg());
      sb.Append(StringTable.Cuc());
      sb.Append(StringTable.CVH());
      sb.Append(StringTable.CVh());
      sb.Append(StringTable.CVI());
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.aQX(), DbType.Guid, customer.CustomerToken());
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.CUd(), DbType.DateTime, customer.JoinedAt());
          // FullName and Segment are bound directly, without Truncate or ToDbValue. Referrer,
          // manager, email and phone go through ToDbValue.
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.aqD(), DbType.String, customer.FullName());
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.apE(), DbType.Guid, DatabaseHelpers.ToDbValue(customer.ReferrerToken()));
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.LocalText649(), DbType.Guid, DatabaseHelpers.ToDbValue(customer.ManagerToken()));
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.aCA(), DbType.String, DatabaseHelpers.ToDbValue(customer.Email()));
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.aqg(), DbType.String, DatabaseHelpers.ToDbValue(customer.Phone()));
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.CUe(), DbType.Guid, customer.AccountToken());
          DatabaseHelpers.AddTypedParameter(cmd, StringTable.CUF(), DbType.String, customer.Segment());

          cmd.ExecuteNonQuery();
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CVi(), ex);
      }
    }

    /// <summary>
    /// Получить максимальный регистрационный номер полномочия
    /// </summary>
    /// <param name="programId">Id полномочия</param>
    public string GetFullName(Guid programId, IDbTransaction transaction) {
      // Reads oid_a, oid_b and oid_c for one program from account.max_organization_light_program.
      // Only the first row is used, if any.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"SELECT oid_a,oid_b,oid_c FROM account.max_organization_light_program WHERE program_id = :guid;");
      try {
        // All three parts start from the same StringTable default, so a missing row or NULL column
        // leaves that default in place rather than null.
        string a = StringTable.ao();
        string b = StringTable.ao();
        string c = StringTable.ao();
        Guid gen_id = Guid.Empty;
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "guid", DbType.Guid, programId);
          using (var reader = cmd.ExecuteReader()) {
            if (reader.Read()) {
              if (!reader.IsDBNull(0)) a = reader.GetString(0);
              if (!reader.IsDBNull(1)) b = reader.GetString(1);
              if (!reader.IsDBNull(2)) c = reader.GetString(2);
              if (!reader.IsDBNull(3)) gen_id = reader.GetGuid(3);
            }
            reader.Close();
          }
        }
        // The three parts are formatted and trimmed only when gen_id matches fullNameRootId.
        // Otherwise only the first part is returned, falling back to an empty string only if it is
        // null.
        if (gen_id == fullNameRootId) {
          return String.Format(StringTable.CachedString710(), a, b, c).Trim();
        }
        return a ?? string.Empty;
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CVK(), ex);
      }
    }

    /// <summary>
    /// Загрузить описание оргструктуры (без списка полномочий)
    /// </summary>
    /// <param name="organizationId">Id оргструктуры</param>
    /// <returns></returns>
    public OrderRecord FindMember(Guid organizationId, IDbTransaction transaction) {
      // SELECT * means the column set follows the table definition. ReadOrder matches columns by
      // name, so column order does not matter and columns it does not recognize are ignored.
      string cmdText = @"SELECT * FROM account.organization WHERE id = :organization_id";
      try {
        OrderRecord ret = null;
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = cmdText;

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, organizationId);

          using (var reader = cmd.ExecuteReader()) {
            // Only the first row is mapped, and when nothing matches, the method returns null
            // rather than an empty record.
            if (reader.Read()) {
              ret = ReadOrder(reader);
            }
            reader.Close();
          }
        }
        return ret;
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CVL(), ex);
      }
    }

    /// <summary>
    /// Applies the same name-matching pattern as ReadPayment to OrderRecord: NULL columns are
    /// skipped, so their properties keep the OrderRecord constructor's values.
    /// </summary>
    private OrderRecord ReadOrder(System.Data.IDataReader reader) {
      OrderRecord ret = new OrderRecord();
      for (int i = 0; i < reader.FieldCount; i++) {
        if (!reader.IsDBNull(i)) {
          string fn = reader.GetName(i);
          if (fn == StringTable.CVl()) {
            ret.SetKey(reader.GetGuid(i));
          } else if (fn == StringTable.Vt()) {
            ret.SetParentKey(reader.GetGuid(i));
          } else if (fn == StringTable.CVM()) {
            ret.SetOptionalKey(new Guid?(reader.GetGuid(i)));
          } else if (fn == StringTable.bgJ()) {
            ret.SetAmount(reader.GetDecimal(i));
          } else if (fn == StringTable.Csk()) {
            ret.SetTitle(reader.GetString(i));
          } else if (fn == StringTable.CsL()) {
            ret.SetDescription(reader.GetString(i));
          } else if (fn == StringTable.bgH()) {
            // The stored integer is cast straight to Phase. A C# enum cast does not validate, so a
            // value not defined in Phase is still accepted.
            ret.SetDetail((Phase)reader.GetInt32(i));
          } else if (fn == StringTable.CVm()) {
            ret.SetCreatedAt(reader.GetDateTime(i));
          } else if (fn == StringTable.Cmf()) {
            ret.SetModifiedAt(reader.GetDateTime(i));
          } else if (fn == StringTable.CVN()) {
            ret.SetApprovedAt(reader.GetDateTime(i));
          } else if (fn == StringTable.aPD()) {
            ret.SetClosedAt(reader.GetDateTime(i));
          } else if (fn == StringTable.CVn()) {
            ret.SetReference(reader.GetString(i));
          } else if (fn == StringTable.bgI()) {
            ret.SetIsActive(reader.GetBoolean(i));
          } else if (fn == StringTable.bgi()) {
            ret.SetIsArchived(reader.GetBoolean(i));
          } else if (fn == StringTable.tP()) {
            ret.SetAssignedKey(new Guid?(reader.GetGuid(i)));
          } else if (fn == StringTable.bgh()) {
            ret.SetReviewerKey(new Guid?(reader.GetGuid(i)));
          } else if (fn == StringTable.CVO()) {
            ret.SetNotes(reader.GetString(i));
          } else if (fn == StringTable.CVo()) {
            ret.SetSummary(reader.GetString(i));
          } else if (fn == StringTable.CVP()) {
            ret.SetIsFinal(reader.GetBoolean(i));
          } else if (fn == StringTable.CVp()) {
            ret.SetRegion(reader.GetString(i));
          } else if (fn == StringTable.vY()) {
            ret.SetCity(reader.GetString(i));
          }
        }
      }
      return ret;
    }

    /// <summary>
    /// Returns id, manager_fio, accept_date and a signed total for one program. Rows with operation
    /// '+' add sum_amount, rows with '-' subtract it, and any other value adds 0. For example,
    /// +100, +50 and −30 give 120.
    /// </summary>
    public InvoiceRecord FindBooking(Guid programId, IDbTransaction transaction) {
      StringBuilder sb = new StringBuilder();
      sb.Append(@"SELECT");
      sb.Append(@" id,");
      sb.Append(@" manager_fio,");
      sb.Append(@" accept_date,");
      sb.Append(@" sum(");
      sb.Append(@" CASE ");
      sb.Append(@" WHEN operation = '+' THEN sum_amount");
      sb.Append(@" WHEN operation = '-' THEN -(sum_amount)");
      sb.Append(@" ELSE 0 ");
      sb.Append(@" END");
      sb.Append(@" ) as amount");
      sb.Append(@" FROM program");
      sb.Append(@" WHERE id = :id");
      sb.Append(@" GROUP BY id limit 1");
      try {
        InvoiceRecord ret = null;
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, programId);

          using (var reader = cmd.ExecuteReader()) {
            if (reader.Read()) {
              // The row goes through ReadInvoice, which recognizes columns only by their
              // StringTable names. Selected columns that match none of them are dropped. Returns
              // null when the program has no rows.
              ret = ReadInvoice(reader);
            }
            reader.Close();
          }
        }
        return ret;
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CVr(), ex);
      }
    }

    /// <summary>
    /// Computes the same signed sum as FindBooking but returns only the number. For example, rows
    /// '+' 200, '-' 75 and '?' 10 give 125.
    /// </summary>
    public decimal GetTotal(Guid programId, IDbTransaction transaction) {
      StringBuilder sb = new StringBuilder();
      sb.Append(@"SELECT sum(");
      sb.Append(@" CASE ");
      sb.Append(@" WHEN operation = '+' THEN sum_amount");
      sb.Append(@" WHEN operation = '-' THEN -(sum_amount)");
      sb.Append(@" ELSE 0 ");
      sb.Append(@" END");
      sb.Append(@" ) as amount");
      sb.Append(@" FROM program");
      sb.Append(@" WHERE id = :id");
      sb.Append(@" GROUP BY id limit 1");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          cmd.Transaction = transaction;
          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, programId);
          var res = cmd.ExecuteScalar();
          if (res != null && res != DBNull.Value) {
            // Convert.ToDecimal accepts any numeric type the provider returns, unlike the unboxing
            // casts elsewhere. No row or a NULL sum yields 0.
            return Convert.ToDecimal(res);
          }
          return decimal.Zero;
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CVs(), ex);
      }
    }

    /// <summary>
    /// Maps up to seven named columns into an InvoiceRecord, skipping NULLs and ignoring unknown
    /// names. Some StringTable keys here also appear in ReadPayment and ReadOrder but feed
    /// different setters.
    /// </summary>
    private InvoiceRecord ReadInvoice(System.Data.IDataReader reader) {
      InvoiceRecord src = new InvoiceRecord();
      for (int i = 0; i < reader.FieldCount; i++) {
        if (!reader.IsDBNull(i)) {
          string fn = reader.GetName(i);
          if (fn == StringTable.LocalText697()) {
            src.SetToken(reader.GetGuid(i));
          } else if (fn == StringTable.aFY()) {
            src.SetIssuedAt(reader.GetDateTime(i));
          } else if (fn == StringTable.LocalText699()) {
            src.SetTotal(reader.GetDecimal(i));
          } else if (fn == StringTable.Byv()) {
            src.SetNumber(reader.GetString(i));
          } else if (fn == StringTable.Byu()) {
            src.SetCurrency(reader.GetString(i));
          } else if (fn == StringTable.LocalText696()) {
            src.SetSecondaryToken(reader.GetGuid(i));
          } else if (fn == StringTable.Vt()) {
            src.SetLinkedToken(new Guid?(reader.GetGuid(i)));
          }
        }
      }
      return src;
    }
    /// <summary>
    /// Обновить размер средств примененных в нотариально удостоверяемой сделки всем полномочиям организации
    /// после изменения процентного соотношения
    /// </summary>
    /// <param name="price">Сумма средств на одно полномочие</param>
    /// <param name="organizationId">Id организации</param>
    public void UpdateBalance(decimal price, Guid organizationId, IDbTransaction transaction) {
      // Writes the same price into sum_amount of every program row belonging to the organization.
      // The amount is not split: three linked programs and a price of 1000 leave each row at 1000.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"ALTER TABLE account.program UPDATE sum_amount = :sum_amount WHERE organization_id = :organization_id");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          DatabaseHelpers.AddTypedParameter(cmd, "sum_amount", DbType.Currency, price);
          DatabaseHelpers.AddTypedParameter(cmd, "organization_id", DbType.Guid, organizationId);
          cmd.Transaction = transaction;
          cmd.ExecuteNonQuery();
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CVt(), ex);
      }
    }

    /// <summary>
    /// Изменить размера средств примененных в нотариально удостоверяемых сделках полномочий
    /// </summary>
    /// <param name="price">Сумма средств на одно полномочие</param>
    /// <param name="instalment">Сумма всех прошлых взносов за полномочие</param>
    /// <param name="programId">Id полномочия</param>
    public void UpdateAmounts(decimal price, decimal instalment, Guid programId, IDbTransaction transaction) {
      // Overwrites price and instalment on a single program row identified by programId. Both
      // values are bound as Currency, and if no row has that id, nothing changes.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"ALTER TABLE program");
      sb.Append(@" UPDATE price = :price, instalment = :instalment");
      sb.Append(@" WHERE id = :id");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          DatabaseHelpers.AddTypedParameter(cmd, "price", DbType.Currency, price);
          DatabaseHelpers.AddTypedParameter(cmd, "instalment", DbType.Currency, instalment);
          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, programId);
          cmd.Transaction = transaction;
          cmd.ExecuteNonQuery();
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CVv(), ex);
      }
    }

    /// <summary>
    /// Удалить полномочие
    /// </summary>
    /// <param name="programId">Id полномочия</param>
    public void DeleteRecord(Guid programId, IDbTransaction transaction) {
      // Removes the organization_program row with the given id. If none exists, zero rows are
      // affected, and because the count is ignored, no error is raised.
      StringBuilder sb = new StringBuilder();
      sb.Append(@"DELETE FROM account.organization_program WHERE id = :id");
      try {
        using (IDbCommand cmd = connection.CreateCommand()) {
          cmd.CommandText = sb.ToString();

          DatabaseHelpers.AddTypedParameter(cmd, "id", DbType.Guid, programId);
          cmd.Transaction = transaction;
          cmd.ExecuteNonQuery();
        }
      } catch (Exception ex) {
        throw new DataMappingException(StringTable.CVw(), ex);
      }
    }
  }
}
