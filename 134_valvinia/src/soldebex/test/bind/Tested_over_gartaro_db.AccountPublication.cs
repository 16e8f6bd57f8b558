/*
 * Records procedure events and publication expenses in a ManagerProcedure/Account database, and
 * saves incoming documents against the debtor's open procedure. AccountPublication and
 * Зарегистрировать_подачу_о_начале_процедуры update a ManagerProcedure row by its GUID.
 * Сохранить_один_документ_в_ФХ resolves a debtor's procedure before passing the file on to
 * _documentGenerator. AddPublicationExpense runs a fixed order: it normalizes the input, skips
 * duplicates, inserts an AccountTransaction, then adds notes to it, and for claims writes
 * CreditorClaim and possibly CreditorClaimHistory rows. All inserts use positional OleDb-style
 * placeholders whose parameters are added in column order through AddDbParam.
 */
using valvinia.db;
using valvinia.mod;
using valvinia.mod.bind_gartaro;
using valvinia.mod.soldebex.bind_gartaro;
using IМетоды = valvinia.mod.soldebex.bind_gartaro.IМетоды;
using valvinia.mod.soldebex.models.documents;
using torlavan;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Globalization;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.IO;

namespace valvinia.soldebex.test.bind
{
  public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IГенератор_документов, IDisposable
  {
    private static int GetMpType(string rawProcedureType)
    {
      // Matching is exact and case-sensitive. Any code not listed logs a warning and yields -1
      // instead of throwing.
      switch(rawProcedureType)
      {
        case "Н": return 2;
        case "ВУ": return 4;
        case "ОД":
        case "КП": return 5;
        case "РД": return 6;
        case "УД":
        case "РИ": return 7;
        default:
          log.Warn("Неизвестный тип для rawProcedureType = " + rawProcedureType + " в GetMpType.");
          return -1;
      }
    }

    private static int? GetDeptorCategory(string deptorCategory, string rawProcType)
    {

      // A null category stays null through the null-conditional call and falls to the default
      // branch, giving 1.
      var lcCategory = deptorCategory?.ToLower();
      // The "ОД" procedure type returns 3 before the category is examined, so any category,
      // including "физическое лицо", maps to 3.
      if (rawProcType == "ОД") return 3;
      switch (lcCategory)
      {
        case "физическое лицо":
          return null;
        case "ликвидируемый должник":
          return 2;
        case "отсутствующий должник":
          return 3;
        default:
          return 1;
      }
    }

    private static string GetDeptorType(string category)
    {
      // Comparison is case-sensitive, unlike GetDeptorCategory. A null or empty category counts as
      // a legal entity ("ul"), while an unrecognized non-empty value returns an empty string.
      switch (category)
      {
        case "Физическое лицо":
          return "fl";
        case "Индивидуальный предприниматель":
          return "ip";
        case "Юридическое лицо":
          return "ul";
        default:
          if (string.IsNullOrEmpty(category))
            return "ul";
          else
            return string.Empty;
      }
    }

    private static string GetMD5HashFromBytes(byte[] inputBytes)
    {
      using (var mD5 = MD5.Create())
      {
        var bytes = mD5.ComputeHash(inputBytes);

        var stringBuilder = new StringBuilder();
        for (var index = 0; index < bytes.Length; ++index)
        {
          // Each byte becomes two lower-case hex digits, so the 16-byte MD5 digest yields a
          // 32-character string.
          stringBuilder.Append(bytes[index].ToString("x2"));
        }
        return stringBuilder.ToString();
      }
    }
    private string GetAssemblyName(DateTime? assemblyRegBegin, bool isAbsentee, bool isRepeated)
    {
      // Builds "<kind>, [date, ]<form>". For example, isRepeated=false, no date and
      // isAbsentee=false give "Первичное, очное". With a date, DateFormat text and another ", "
      // are inserted between the two words.
      var result = new StringBuilder();
      if (isRepeated)
      {
        result.Append("Повторное");
      }
      else
      {
        result.Append("Первичное");
      }
      result.Append(", ");
      if (assemblyRegBegin.HasValue)
      {
        result.Append(assemblyRegBegin.Value.Date.ToString(DateFormat));
        result.Append(", ");
      }
      if (isAbsentee)
      {
        result.Append("заочное");
      }
      else
      {
        result.Append("очное");
      }

      return result.ToString();
    }



    public torlavan.models.AccountPublicationResult AccountPublication(string procedure_id, string date_time, string newspaper_no, string post_no, string message)
    {
      // The marker call comes before any validation, so it runs even when the procedure id is not
      // found.
      _functionMarker.Mark(MarkType.CommitInPau);
      // Guid.Parse throws FormatException on a malformed id, so bad input fails before any query
      // runs.
      var procId = Guid.Parse(procedure_id);
      d.top_limit(1, out var top, out var limit);

      var results = c.execute_query(
      @"
                select " + top + @"
                    mp.manproc_id as manproc_id
                from
                    ManagerProcedure mp
                where
                    mp.manproc_id = @procedure_id
                " + limit + @"
                ;", new
      {
        procedure_id = procId
      });
      // Only the not-found result carries a message. The update result below reports success
      // through ok alone.
      if (results.Count == 0)
      {
        return new torlavan.models.AccountPublicationResult
        {
          ok = false,
          message = "процедура не найдена"
        };
      }

      var update_query =
        @"
                UPDATE ManagerProcedure
                SET submit_message = @message, publication_date = @date, newspaper_no = @newspaper_no, poster_no = @post_no
                WHERE manproc_id = @procedure_id";
      // If date_time does not match DateFormat exactly, the update still runs, with
      // publication_date set to null.
      DateTime? date = null;
      if (DateTime.TryParseExact(date_time, DateFormat, CultureInfo.InvariantCulture,
        DateTimeStyles.None, out var parse))
      {
        date = parse;
      }

      var affectedRows = c.execute_query_get_affected_rows(update_query, new
      {
        message = message,
        date = date,
        newspaper_no = newspaper_no,
        post_no = post_no,
        procedure_id = procId
      });

      // Success means exactly one row changed. Zero affected rows after the existence check gives
      // ok = false.
      return new torlavan.models.AccountPublicationResult
      {
        ok = affectedRows == 1
      };
    }

    public virtual void Сохранить_документы_в_ФХ(IEnumerable<DocumentInfo> документы)
    {
      // A null collection is treated as empty. Documents are saved one by one, and an exception
      // from one stops the rest.
      foreach (var документ in документы ?? Enumerable.Empty<DocumentInfo>())
      {
        Сохранить_один_документ_в_ФХ(документ);
      }
    }

    public virtual void Сохранить_один_документ_в_ФХ(DocumentInfo document)
    {
      d.top_limit(1, out var top, out var limit);
      // A document matches when any one of its INN, OGRN or SNILS equals the debtor's. Only
      // procedures not closed are considered, newest procedure_start first.
      var query =
        @"
            select " + top + @"
                mp.manproc_id as manproc_id
            from
                ManagerProcedure mp
                inner join Deptor d ON d.deptor_id = mp.deptor_id
             where
                mp.closed = False
                AND (d.inn = @deptor_inn OR d.ogrn = @deptor_ogrn OR d.snils = @deptor_snils)
            order by
                mp.procedure_start desc " + limit + @"
            ;";
      var results = c.execute_query(query, new
      {
        deptor_inn = document.debtor_inn,
        deptor_ogrn = document.debtor_ogrn,
        deptor_snils = document.debtor_snils
      });

      // Anything other than exactly one returned row throws. A debtor with no open procedure
      // therefore fails here rather than being skipped.
      if (1 != results.Count)
      {
        throw new Exception(
          string.Format("found {0} ManagerProcedure rows for inn={1}, ogrn={2}, snils={3}",
            results.Count, document.debtor_inn, document.debtor_ogrn, document.debtor_snils
          ));
      }
      
      var проц = new Процедура()
      {
        ama_id = results[0].manproc_id.ToString(),
        АУ = new АУ
        {
          ИНН = document.manager_inn
        },
        должник = new Должник
        {
          ИНН = document.debtor_inn,
          ОГРН = document.debtor_ogrn,
          СНИЛС = document.debtor_snils
        }
      };
            // The file name is URL-unescaped first, so percent-encoded names reach storage in
            // decoded form.
            _documentGenerator.сохранение_документа_в_фх(проц, Uri.UnescapeDataString(document.filename), document.file_body_html, document.file_body);
    }

    public void Зарегистрировать_подачу_о_начале_процедуры(IПроцедура процедура, bool true_начали_false_снять_отметку_о_подаче)
    {
      var procedure_id = Guid.Parse(процедура.ama_id);
      // true stamps today's date (no time part); false writes null, clearing the submission mark.
      var submission_date = true_начали_false_снять_отметку_о_подаче ? DateTime.Today : (DateTime?)null;

      const string query =
        @"UPDATE ManagerProcedure
                  SET submit_date = @submission_date
                  WHERE manproc_id = @procedure_id";
      var affectedRows = c.execute_query_get_affected_rows(query, 
        new
      {
        submission_date,
        procedure_id,
      });
      // Throws unless exactly one row was updated, for example when the GUID matches no procedure.
      if (affectedRows != 1)
      {
        throw new Exception(
          string.Format("found {0} ManagerProcedure rows for procedure_id={1}",
            affectedRows, procedure_id
          ));
      }
    }

    public torlavan.models.AccountPublicationResult AddPublicationExpense(torlavan.models.PublicationExpense расход)
    {
      // Validation happens before any database access. Because amount must be positive, the
      // negated value stored later is always negative.
      if (расход == null) throw new ArgumentNullException(nameof(расход));
      if (string.IsNullOrWhiteSpace(расход.procedure_id))
        throw new ArgumentException("Не указана процедура", nameof(расход));
      if (расход.amount <= 0)
        throw new ArgumentException("Сумма расхода должна быть больше нуля", nameof(расход));

      var procedureId = Guid.Parse(расход.procedure_id);
      // The group match ignores case. A main (debtor) account selects fallback 1 and a debtor
      // account id, while any other group selects 0 and leaves deptor_account_id null.
      var isDebtorAccount = string.Equals(расход.account_group, AccountGroupMain, StringComparison.OrdinalIgnoreCase);
      var accountGroupFallback = isDebtorAccount ? 1 : 0;
      var accountId = GetAccountIdByGroup(procedureId, accountGroupFallback, isDebtorAccount);
      var deptorAccountId = isDebtorAccount ? GetPrimaryDeptorAccountId(procedureId) : (Guid?)null;
      var date = DateTime.Today;
      // An unparseable or empty paid_date silently falls back to today.
      if (TryParseExpenseDate(расход.paid_date, out var parsedDate))
      {
        date = parsedDate;
      }

      var category = string.IsNullOrWhiteSpace(расход.expense_type)
        ? "Расходы на опубликование сообщений в газетах"
        : расход.expense_type.Trim();
      var subcategory = string.IsNullOrWhiteSpace(расход.expense_purpose)
        ? "Опубликование сведений"
        : расход.expense_purpose.Trim();
      var newspaperNo = NormalizeIssueNumber(расход.newspaper_no);
      var adNo = NormalizeIssueNumber(расход.advertisement_no);
      var publishDate = TryParseExpenseDate(расход.publish_date, out var parsedPublishDate)
        ? parsedPublishDate
        : date;
      // Example: newspaper_no "№ 12" and advertisement_no "#345" normalize to "12" and "345",
      // giving "Опубликование сведений, газета №12, объявление №345 от " plus publishDate in
      // DateFormat. publishDate falls back to the payment date.
      var notes = "Опубликование сведений, газета №" + newspaperNo + ", объявление №" + adNo + " от " + publishDate.ToString(DateFormat);
 
      // Repeating the same expense returns ok without inserting anything, so callers may retry
      // safely.
      if (PublicationExpenseAlreadyExists(procedureId, newspaperNo, adNo, notes))
      {
        return new torlavan.models.AccountPublicationResult { ok = true };
      }

      var transactionId = Guid.NewGuid();
      var claimId = расход.add_to_claims ? Guid.NewGuid() : (Guid?)null;
      // The creditor contact is checked before anything is written, so a missing contact cannot
      // leave a transaction without its claim.
      if (claimId.HasValue && !(isDebtorAccount ? GetContactIdByInn(KommersantInn) : GetManagerContactId(procedureId)).HasValue)
      {
        throw new Exception(isDebtorAccount ? "Не найден контрагент Коммерсантъ" : "Не найден контрагент АУ");
      }
      // Stored as an outflow: -Math.Abs turns an amount of 150 into -150. The claim below receives
      // the positive 150.
      InsertAccountTransaction(
          transactionId,
          accountId,
          date,
          -Math.Abs(расход.amount),
          category,
          subcategory,
          GetKommersantPayerName(),
          deptorAccountId: deptorAccountId,
          outcomeIsConfirmed: расход.outcome_is_confirmed,
          curClaimId: claimId);
      // Notes are not part of the insert column list, so they are written by a second statement
      // keyed on the new transaction id.
      c.execute_query_get_affected_rows(
        @"UPDATE AccountTransaction
                  SET notes = @notes
                  WHERE transaction_id = @transaction_id",
        new
        {
          notes,
          transaction_id = transactionId
        });

      if (claimId.HasValue)
      {
        CreateCurrentClaim(procedureId, transactionId, claimId.Value, date, Math.Abs(расход.amount), category, notes, isDebtorAccount);
      }

      return new torlavan.models.AccountPublicationResult { ok = true };
    }

    private bool PublicationExpenseAlreadyExists(Guid procedureId, string newspaperNo, string advertisementNo, string notes)
    {
      d.top_limit(1, out var top, out var limit);
      // Picks the SQL dialect: ilike concatenation on PostgreSQL ("pg"), InStr otherwise. Both
      // perform substring searches.
      var isPg = string.Equals(c.rdbms(), "pg", StringComparison.InvariantCultureIgnoreCase);

      string condition;
      object parameters;

      // With both numbers present, both must occur in notes, or both in payment_basing, on any
      // transaction of the procedure's accounts. AddPublicationExpense always passes non-empty
      // notes, so when one number is blank it falls to the notes-substring branch.
      if (!string.IsNullOrWhiteSpace(newspaperNo) && !string.IsNullOrWhiteSpace(advertisementNo))
      {
        var newspaperPart = newspaperNo.Trim();
        var adPart = advertisementNo.Trim();
        condition = isPg
          ? "((act.notes ilike '%' || @newspaper_part || '%' and act.notes ilike '%' || @ad_part || '%') or (act.payment_basing ilike '%' || @newspaper_part || '%' and act.payment_basing ilike '%' || @ad_part || '%'))"
          : "((InStr(1, act.notes, @newspaper_part) > 0 and InStr(1, act.notes, @ad_part) > 0) or (InStr(1, act.payment_basing, @newspaper_part) > 0 and InStr(1, act.payment_basing, @ad_part) > 0))";
        parameters = new
        {
          procedure_id = procedureId,
          newspaper_part = newspaperPart,
          ad_part = adPart
        };
      }
      else if (!string.IsNullOrWhiteSpace(notes))
      {
        condition = isPg
          ? "(act.notes ilike '%' || @notes_part || '%' or act.payment_basing ilike '%' || @notes_part || '%')"
          : "(InStr(1, act.notes, @notes_part) > 0 or InStr(1, act.payment_basing, @notes_part) > 0)";
        parameters = new
        {
          procedure_id = procedureId,
          notes_part = notes
        };
      }
      else
      {
        return false;
      }

      // Only the dialect-specific condition text is concatenated in; the compared values travel as
      // parameters.
      var query =
        "\r\n                select " + top + "\r\n                    act.transaction_id as transaction_id\r\n                from\r\n                    AccountTransaction act\r\n                    inner join Account a on a.account_id = act.account_id\r\n                where\r\n                    a.manproc_id = @procedure_id\r\n                    and " + condition + "\r\n                " + limit + "\r\n                ;";
      var rows = c.execute_query(query, parameters);
      return rows.Count > 0;
    }

    private void InsertAccountTransaction(Guid transactionId, Guid accountId, DateTime date, decimal amount,
      string category, string subcategory, string payer, Guid? deptorAccountId, bool outcomeIsConfirmed, Guid? curClaimId)
    {
      try
      {
        // The placeholders are positional, so the AddDbParam calls below must stay in exactly the
        // column order of this list.
        ExecuteOleInsert(
          "INSERT INTO AccountTransaction (transaction_id, account_id, transaction_type, transaction_date, date_created, amount, category, subcategory, deptor_account_id, payer, payment_date, is_outcome_on_procedure, outcome_is_confirmed, has_pinned_file, is_debt_exact, income_is_confirmed, show_in_report, cur_claim_id) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)",
          cmd =>
          {
            AddDbParam(cmd, "@transaction_id", transactionId, DbType.Guid);
            AddDbParam(cmd, "@account_id", accountId, DbType.Guid);
            AddDbParam(cmd, "@transaction_type", 2, DbType.Int32);
            AddDbParam(cmd, "@transaction_date", date.Date, DbType.Date);
            AddDbParam(cmd, "@date_created", DateTime.Now, DbType.DateTime);
            AddDbParam(cmd, "@amount", amount, DbType.Currency);
            AddDbParam(cmd, "@category", category ?? string.Empty, DbType.String);
            AddDbParam(cmd, "@subcategory", subcategory ?? string.Empty, DbType.String);
            AddDbParam(cmd, "@deptor_account_id", (object)deptorAccountId ?? DBNull.Value, DbType.Guid);
            AddDbParam(cmd, "@payer", payer ?? string.Empty, DbType.String);
            // payment_date and transaction_date both get the date part of the same value.
            AddDbParam(cmd, "@payment_date", date.Date, DbType.Date);
            AddDbParam(cmd, "@is_outcome_on_procedure", true, DbType.Boolean);
            AddDbParam(cmd, "@outcome_is_confirmed", outcomeIsConfirmed, DbType.Boolean);
            AddDbParam(cmd, "@has_pinned_file", false, DbType.Boolean);
            AddDbParam(cmd, "@is_debt_exact", false, DbType.Boolean);
            AddDbParam(cmd, "@income_is_confirmed", true, DbType.Boolean);
            AddDbParam(cmd, "@show_in_report", true, DbType.Boolean);
            AddDbParam(cmd, "@cur_claim_id", (object)curClaimId ?? DBNull.Value, DbType.Guid);
          }
        );
      }
      catch (Exception ex)
      {
        // The full exception goes to the log, but the rethrown exception carries only the message.
        log.Error("AccountTransaction insert failed", ex);
        throw new Exception(ex.Message);
      }
    }

    private static void AddOleDbValue(IDbCommand cmd, string parameterName, object value)
    {
      var param = cmd.CreateParameter();
      param.ParameterName = parameterName.StartsWith("@") ? parameterName : "@" + parameterName;
      param.Value = value ?? DBNull.Value;
      cmd.Parameters.Add(param);
    }

    private static void AddDbParam(IDbCommand cmd, string name, object value, DbType dbType)
    {
      var param = cmd.CreateParameter();
      // A leading "@" is dropped from the name. With positional "?" placeholders, order rather
      // than name decides binding.
      param.ParameterName = name.StartsWith("@") ? name.Substring(1) : name;
      param.Value = value ?? DBNull.Value;
      if (param is OleDbParameter ole)
      {
        // For OleDb, DateTime is mapped to OleDbType.Date, which carries a time part, while
        // DbType.Date values pass through unchanged. Other providers get Currency converted to
        // Decimal.
        if (dbType == DbType.DateTime)
          ole.OleDbType = OleDbType.Date;
        else
          param.DbType = dbType;
      }
      else
      {
        if (dbType == DbType.Currency)
          dbType = DbType.Decimal;
        param.DbType = dbType;
      }
      cmd.Parameters.Add(param);
    }

    private static string NormalizeIssueNumber(string value)
    {
      if (string.IsNullOrWhiteSpace(value)) return string.Empty;
      var normalized = value.Trim();
      // Strips any run of leading numero or hash signs and spaces. For example, "  № 12 " becomes
      // "12", "##5" becomes "5", and null or blank becomes "".
      while (normalized.Length > 0 && (normalized[0] == '№' || normalized[0] == '#' || normalized[0] == '\u2116' || char.IsWhiteSpace(normalized[0])))
      {
        normalized = normalized.Substring(1).TrimStart();
      }
      return normalized.Trim();
    }

    private static bool TryParseExpenseDate(string value, out DateTime date)
    {
      date = default(DateTime);
      if (string.IsNullOrWhiteSpace(value)) return false;
      // Exact formats from ExpenseDateFormats are tried first, then a lenient ru-RU parse (day
      // before month). Either way, the time part is discarded.
      if (DateTime.TryParseExact(value.Trim(), ExpenseDateFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, out var parsed))
      {
        date = parsed.Date;
        return true;
      }
      if (DateTime.TryParse(value.Trim(), CultureInfo.GetCultureInfo("ru-RU"), DateTimeStyles.None, out parsed))
      {
        date = parsed.Date;
        return true;
      }
      return false;
    }

    private void CreateCurrentClaim(Guid procedureId, Guid transactionId, Guid claimId, DateTime date, decimal amount, string category, string notes, bool isDebtorAccount)
    {
      // The creditor is the newspaper publisher when the debtor's account paid, otherwise the
      // administrator's own contact; without a contact the claim is not created, and the caller
      // checks this before the transaction is inserted.
      var contactId = isDebtorAccount ? GetContactIdByInn(KommersantInn) : GetManagerContactId(procedureId);
      if (!contactId.HasValue)
      {
        throw new Exception(isDebtorAccount ? "Не найден контрагент Коммерсантъ" : "Не найден контрагент АУ");
      }
      // The claim is filed in a registry that is either found or created for this contact and
      // date.
      var registryId = GetOrCreateCreditorRegistry(procedureId, contactId.Value, date);
      // The line number is derived from the current maximum in the QueueCurrentFirst queue, part
      // 0, across all of the procedure's registries.
      var claimNumberLine = NextNumberLine(
        @"select max(cc.number_line) as number_line
                  from CreditorClaim cc
                  inner join CreditorRegistry cr on cr.registry_id = cc.registry_id
                  where cr.manproc_id = @procedure_id and cr.queue = @queue and cr.part = 0",
        new { procedure_id = procedureId, queue = QueueCurrentFirst });
      var payerText = isDebtorAccount ? "должника" : "АУ";
      // Produces text such as "от 05.03.2024, Опубликование сведений, оплата за счет средств
      // должника". The date format here is fixed, not DateFormat.
      var claimText = "от " + date.ToString("dd.MM.yyyy") + ", " +
        "Опубликование сведений, оплата за счет средств " + payerText;
      ExecuteOleInsert(
        "INSERT INTO CreditorClaim (claim_id, root_id, registry_id, transaction_id, claim_date, date_in, datetime_added, claim_sum, commitment, claim, include, number_line, canvote, is_mortgaged_property, is_archive, is_denied, dont_take_in_mass_repayment) VALUES (?,?,?,?,?,?,?,?,?,?,?," +
        "?,?,?,?,?,?)",
        cmd =>
        {
          AddDbParam(cmd, "@claim_id", claimId, DbType.Guid);
          // root_id equals claim_id, making the new claim its own root.
          AddDbParam(cmd, "@root_id", claimId, DbType.Guid);
          AddDbParam(cmd, "@registry_id", registryId, DbType.Guid);
          AddDbParam(cmd, "@transaction_id", transactionId, DbType.Guid);
          AddDbParam(cmd, "@claim_date", date.Date, DbType.DateTime);
          AddDbParam(cmd, "@date_in", date.Date, DbType.DateTime);
          AddDbParam(cmd, "@datetime_added", DateTime.Now, DbType.DateTime);
          AddDbParam(cmd, "@claim_sum", amount, DbType.Currency);
          AddDbParam(cmd, "@commitment", category ?? string.Empty, DbType.String);
          AddDbParam(cmd, "@claim", claimText, DbType.String);
          AddDbParam(cmd, "@include", true, DbType.Boolean);
          AddDbParam(cmd, "@number_line", claimNumberLine, DbType.Int64);
          AddDbParam(cmd, "@canvote", false, DbType.Boolean);
          AddDbParam(cmd, "@is_mortgaged_property", false, DbType.Boolean);
          AddDbParam(cmd, "@is_archive", false, DbType.Boolean);
          AddDbParam(cmd, "@is_denied", false, DbType.Boolean);
          AddDbParam(cmd, "@dont_take_in_mass_repayment", false, DbType.Boolean);
        }
      );
      // Only debtor-paid claims get a history row. An administrator-paid claim stays open.
      if (!isDebtorAccount) return;
      var histId = Guid.NewGuid();
      var histNumberLine = NextNumberLine(
        @"select max(h.number_line) as number_line
                  from CreditorClaimHistory h
                  where h.claim_id = @claim_id",
        new { claim_id = claimId });
      // The history row records the claim as paid in full on the same date: sum_paid equals the
      // amount, sum_rest is 0, and outcome_id points to the transaction.
      ExecuteOleInsert(
        "INSERT INTO CreditorClaimHistory (hist_id, root_id, claim_id, date_in, date_paid, sum_paid, sum_rest, number_line, outcome_id) VALUES (?,?,?,?,?,?,?,?,?)",
        cmd =>
        {
          AddDbParam(cmd, "@hist_id", histId, DbType.Guid);
          AddDbParam(cmd, "@root_id", histId, DbType.Guid);
          AddDbParam(cmd, "@claim_id", claimId, DbType.Guid);
          AddDbParam(cmd, "@date_in", date.Date, DbType.DateTime);
          AddDbParam(cmd, "@date_paid", date.Date, DbType.DateTime);
          AddDbParam(cmd, "@sum_paid", amount, DbType.Currency);
          AddDbParam(cmd, "@sum_rest", 0m, DbType.Currency);
          AddDbParam(cmd, "@number_line", histNumberLine, DbType.Int64);
          AddDbParam(cmd, "@outcome_id", transactionId, DbType.Guid);
        }
      );
    }

  }
}
