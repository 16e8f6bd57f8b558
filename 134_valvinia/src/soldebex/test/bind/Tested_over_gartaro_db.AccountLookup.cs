/*
 * Looks up single rows with parameterized SQL: the top and bottom strings from top_limit are
 * spliced around each query with a limit of one, so only the first matching row is read. The
 * account lookups throw when no row is found. The payer-name lookup falls back to
 * KommersantPayerFallback instead.
 */
using System;
using valvinia.db;
using valvinia.mod.bind_gartaro;
using valvinia.mod.soldebex.bind_gartaro;
using IМетоды = valvinia.mod.soldebex.bind_gartaro.IМетоды;
using log4net;

namespace valvinia.soldebex.test.bind {
	public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IГенератор_документов, IDisposable {

		private static readonly string[] ExpenseDateFormats = {
			"dd.MM.yyyy HH:mm",
			"dd.MM.yyyy H:mm",
			"dd.MM.yyyy"
		};
		private static readonly Guid ContactTypePerson = new Guid("00000001-0000-0000-0000-000000000000");
		private static log4net.ILog log = LogManager.GetLogger(typeof(Tested_over_gartaro_db));

		/// <summary>
		/// Returns the first account in the procedure with the given group. isDebtorAccount only
		/// chooses the error message. With no ORDER BY, which row wins among several is not fixed.
		/// </summary>
		private Guid GetAccountIdByGroup(Guid procedureId, int accountGroup, bool isDebtorAccount) {
			string top; string bottom;
			d.top_limit(1, out top, out bottom);
			var accounts = c.execute_query(@"
                select " + top + @"
                    a.account_id as account_id
                from
                    Account a
                where
                    a.manproc_id = @procedure_id
                    and a.account_group = @account_group
                " + bottom + @"
                ;", new {
				procedure_id = procedureId,
				account_group = accountGroup
			});
			if(accounts.Count < 1)
				throw new Exception(isDebtorAccount ? "Отсутствует учётная группа средств должника" : "Отсутствует учётная группа собственных средств АУ");
			// The id is round-tripped through ToString, so Guid.Parse throws if the column value
			// is not in a GUID format.
			return Guid.Parse(accounts[0].account_id.ToString());
		}

		/// <summary>
		/// Picks the debtor's active accounts of type 1 for the procedure's debtor, ordered by id,
		/// so the lowest deptor_account_id is returned.
		/// </summary>
		private Guid GetPrimaryDeptorAccountId(Guid procedureId) {
			string top; string bottom;
			d.top_limit(1, out top, out bottom);
			var deptorAccounts = c.execute_query(@"
                select " + top + @"
                    da.deptor_account_id as deptor_account_id
                from
                    DeptorAccount da
                    inner join ManagerProcedure mp on mp.deptor_id = da.deptor_id
                where
                    da.is_active
                    and da.account_type = 1
                    and mp.manproc_id = @procedure_id
                order by
                    da.deptor_account_id
                " + bottom + @"
                ;", new { procedure_id = procedureId });
			if(deptorAccounts.Count < 1)
				throw new Exception("Основной счёт должника не был задан");
			return Guid.Parse(deptorAccounts[0].deptor_account_id.ToString());
		}

		/// <summary>
		/// Falls back when no contact has KommersantInn, or when that contact's lastname is null,
		/// empty or whitespace.
		/// </summary>
		private string GetKommersantPayerName() {
			var payerContactId = GetContactIdByInn(KommersantInn);
			if(!payerContactId.HasValue)
				return KommersantPayerFallback;
			var payerLastname = GetContactLastname(payerContactId.Value);
			return string.IsNullOrWhiteSpace(payerLastname)
				? KommersantPayerFallback
				: payerLastname;
		}

		private string GetContactLastname(Guid contactId) {
			string top; string bottom;
			d.top_limit(1, out top, out bottom);
			var contacts = c.execute_query(@"
                select " + top + @"
                    lastname as lastname
                from
                    Contact
                where
                    contact_id = @contact_id
                " + bottom + @"
                ;", new { contact_id = contactId });
			// Yields null when no contact row exists, so the caller's whitespace check covers both
			// a missing contact and an empty lastname.
			return contacts.Count < 1
				? null
				: ToNullableString((object)contacts[0].lastname);
		}
	}
}
