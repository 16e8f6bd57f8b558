/*
 * Reads and writes contacts, account transactions, accounts, procedure data and current creditor
 * claims over one shared IDbConnection. Each query or insert method builds its own parameterised
 * command on that connection. It wraps any failure in a new exception whose message names the
 * operation and keeps the original as the inner exception. Each transaction query passes its rows
 * through MakeAmountsPositive, so amounts come back as magnitudes. GetCurrentClaims runs
 * LoadCurrentClaims and GetPaidSumsByClaim inside one read-committed transaction and nets payments
 * against claims, while GetClaimDetails chains GetClaimNumber and GetClaimHistories. InsertContact
 * and InsertContactLog take an optional transaction so a caller can write a contact and its
 * journal entry together.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Text;

namespace DebtorAccounts
{
	/// <summary>
	/// Доступ к данным контрагентов.
	/// </summary>
	internal sealed class CreditorDataAccess
	{
		/// <summary>
		/// Соединение.
		/// </summary>
		readonly IDbConnection connection;
		/// <summary>
		/// ID физ. лица в Типах контрагентов.
		/// </summary>
		readonly Guid individualTypeId = new Guid("00000001-0000-0000-0000-000000000000");

		/// <summary>
		/// Конструктор.
		/// </summary>
		public CreditorDataAccess(IDbConnection connection)
		{
			// The connection is only stored. The class never opens, closes or disposes it, so the
			// caller keeps ownership and must open it before any query or BeginTransaction runs.
			this.connection = connection;
		}

		#region Работа с контрагентами
		/// <summary>
		/// Получить контрагента по ИНН.
		/// </summary>
		/// <param name="inn">ИНН.</param>
		/// <returns>БД с контрагентом.</returns>
		public OBVEVO.Data.ContactDS GetContactByInn(string inn)
		{
			// Fills a fresh typed dataset. If no contact has this INN the Contact table is simply
			// empty, and if several contacts share it they all come back.
			OBVEVO.Data.ContactDS contacts = new OBVEVO.Data.ContactDS();
			System.Data.IDbDataAdapter adapter = GARTARO.Data.CS.Common.CreateDataAdapter(connection);
			// Maps the adapter's default result table name "Table" onto the typed Contact table,
			// so Fill loads rows into contacts.Contact rather than adding a new table.
			adapter.TableMappings.Add("Table", "Contact");
			try
			{
				string query = "SELECT contact_id, inn, type_id, lastname, firstname, middlename FROM Contact WHERE inn=@inn";
				// The new command becomes the adapter's SelectCommand and is disposed by the using
				// block once Fill has run.
				using (System.Data.IDbCommand command = adapter.SelectCommand = connection.CreateCommand())
				{
					adapter.SelectCommand.CommandText = query;
					GARTARO.Data.CS.Common.AddParameter(adapter.SelectCommand, "@inn", inn);
					adapter.Fill(contacts);
				}
				return contacts;
			}
			catch (System.Exception ex)
			{
				// Any failure, including one from parameter setup or Fill, is rethrown as a plain
				// Exception with the original kept as the inner exception.
				throw new System.Exception("Ошибка при получении контрагента по ИНН", ex);
			}
		}
		#endregion
		/// <summary>
		/// Получить контрагента по ID.
		/// </summary>
		/// <param name="contactId">ID контрагента.</param>
		/// <returns>БД с контрагентом.</returns>
		public OBVEVO.Data.ContactDS GetContactById(System.Guid contactId)
		{
			// Same flow as GetContactByInn, filtered on contact_id. An unknown id yields an empty
			// Contact table rather than an error.
			OBVEVO.Data.ContactDS contacts = new OBVEVO.Data.ContactDS();
			System.Data.IDbDataAdapter adapter = GARTARO.Data.CS.Common.CreateDataAdapter(connection);
			adapter.TableMappings.Add("Table", "Contact");
			try
			{
				string query = "SELECT contact_id, inn, type_id, lastname, firstname, middlename FROM Contact WHERE contact_id=@contact_id";
				using (System.Data.IDbCommand command = adapter.SelectCommand = connection.CreateCommand())
				{
					adapter.SelectCommand.CommandText = query;
					GARTARO.Data.CS.Common.AddParameter(adapter.SelectCommand, "@contact_id", contactId);
					adapter.Fill(contacts);
				}
				return contacts;
			}
			catch (System.Exception ex)
			{
				throw new System.Exception("Ошибка при получении контрагента по ID", ex);
			}
		}

		#region Работа с дебиторской задолженностью
		/// <summary>
		/// Получить по сумме, дате и номеру документа поступления/списания в БД.
		/// </summary>
		/// <param name="sum">Сумма.</param>
		/// <param name="date">Дата.</param>
		/// <param name="docnum">Номер документа.</param>
		/// <param name="accountId">ID счёта учетной группы.</param>
		/// <returns>БД с поступлениями/списаниями.</returns>
		public OBVEVO.Data.AccountDS FindDuplicateTransactions(decimal sum, System.DateTime date, string docnum, System.Guid accountId)
		{
			// Collects stored rows of the same account, day and document number whose amount
			// equals the given sum, in the sign each transaction type uses.
			OBVEVO.Data.AccountDS transactions = new OBVEVO.Data.AccountDS();
			System.Data.IDbDataAdapter adapter = GARTARO.Data.CS.Common.CreateDataAdapter(connection);
			adapter.TableMappings.Add("Table", "AccountTransaction");
			try
			{
				// Type 2 rows match only when outcome_is_confirmed is true and the stored amount
				// equals the negated sum. Type 1 rows match the positive sum. Unconfirmed type 2
				// rows never appear here.
				string query = "SELECT * FROM AccountTransaction WHERE account_id = @account_id AND payment_date=@date AND docnum = @docnum AND ((transaction_type = 2 AND outcome_is_confirmed AND amount = @amount_outcome) OR (transaction_type = 1 AND amount = @amount_income))";
				using (System.Data.IDbCommand command = adapter.SelectCommand = connection.CreateCommand())
				{
					adapter.SelectCommand.CommandText = query;
					// The sign of the input is ignored. A sum of -1200 or 1200 gives absSum 1200,
					// so type 2 rows are searched at -1200 and type 1 rows at 1200.
					decimal absSum = System.Math.Abs(sum);
					GARTARO.Data.CS.Common.AddParameter(adapter.SelectCommand, "@account_id", accountId);
					// date.Date drops the time of day, so only rows whose payment_date equals
					// midnight of that day match.
					GARTARO.Data.CS.Common.AddTypedParameter(adapter.SelectCommand, "@date", System.Data.DbType.DateTime, date.Date);
					GARTARO.Data.CS.Common.AddParameter(adapter.SelectCommand, "@docnum", docnum);
					GARTARO.Data.CS.Common.AddTypedParameter(adapter.SelectCommand, "@amount_outcome", System.Data.DbType.Currency, -1 * absSum);
					GARTARO.Data.CS.Common.AddTypedParameter(adapter.SelectCommand, "@amount_income", System.Data.DbType.Currency, absSum);
					adapter.Fill(transactions);
					// Runs before returning, so callers see a matched type 2 amount of -1200 as
					// 1200.
					this.MakeAmountsPositive(transactions);
				}
				return transactions;
			}
			catch (System.Exception ex)
			{
				throw new System.Exception("Ошибка при получении дубликатов доходов/расходов", ex);
			}
		}
		/// <summary>
		/// Получить по сумме, дате, номеру документа и инн поступления/списания в БД.
		/// </summary>
		/// <param name="sum">Сумма.</param>
		/// <param name="date">Дата.</param>
		/// <param name="docnum">Номер документа.</param>
		/// <param name="accountId">ID счёта учетной группы.</param>
		/// <param name="payerInn">ИНН.</param>
		/// <returns>БД с поступлениями/списаниями.</returns>
		public OBVEVO.Data.AccountDS FindDuplicateTransactionsWithInn(decimal sum, System.DateTime date, string docnum, System.Guid accountId, string payerInn)
		{
			OBVEVO.Data.AccountDS transactions = new OBVEVO.Data.AccountDS();
			System.Data.IDbDataAdapter adapter = GARTARO.Data.CS.Common.CreateDataAdapter(connection);
			adapter.TableMappings.Add("Table", "AccountTransaction");
			try
			{
				// Same search as FindDuplicateTransactions with an extra payer_inn equality. The
				// embedded line breaks only lay out the SQL text.
				string query = "\r\nSELECT * \r\nFROM AccountTransaction \r\nWHERE account_id = @account_id \r\nAND payment_date=@date AND docnum = @docnum AND payer_inn = @payer_inn\r\nAND ((transaction_type = 2 AND outcome_is_confirmed AND amount = @amount_outcome) \r\nOR (transaction_type = 1 AND amount = @amount_income))";
				using (System.Data.IDbCommand command = adapter.SelectCommand = connection.CreateCommand())
				{
					adapter.SelectCommand.CommandText = query;
					decimal absSum = System.Math.Abs(sum);
					// Unlike the first variant, every parameter here is typed, and the text values
					// pass through DbValue.
					GARTARO.Data.CS.Common.AddTypedParameter(adapter.SelectCommand, "@account_id", System.Data.DbType.Guid, accountId);
					GARTARO.Data.CS.Common.AddTypedParameter(adapter.SelectCommand, "@date", System.Data.DbType.DateTime, date.Date);
					GARTARO.Data.CS.Common.AddTypedParameter(adapter.SelectCommand, "@docnum", System.Data.DbType.String, GARTARO.Data.CS.Common.DbValue(docnum));
					GARTARO.Data.CS.Common.AddTypedParameter(adapter.SelectCommand, "@payer_inn", System.Data.DbType.String, GARTARO.Data.CS.Common.DbValue(payerInn));
					GARTARO.Data.CS.Common.AddTypedParameter(adapter.SelectCommand, "@amount_outcome", System.Data.DbType.Currency, -1 * absSum);
					GARTARO.Data.CS.Common.AddTypedParameter(adapter.SelectCommand, "@amount_income", System.Data.DbType.Currency, absSum);
					adapter.Fill(transactions);
					this.MakeAmountsPositive(transactions);
				}
				return transactions;
			}
			catch (System.Exception ex)
			{
				throw new System.Exception("Ошибка при получении дубликатов доходов/расходов №2", ex);
			}
		}
		/// <summary>
		/// Получить неподтверждённое списание в БД.
		/// </summary>
		/// <param name="sum">Сумма списания.</param>
		/// <param name="date">Дата платежа.</param>
		/// <param name="accountId">ID учётной группы.</param>
		/// <returns>БД с поступлениями/списаниями.</returns>
		public OBVEVO.Data.AccountDS GetUnconfirmedOutcomes(decimal sum, System.DateTime date, System.Guid accountId)
		{
			// Builds a query for type 2 rows not yet confirmed, dated on or before the given day,
			// whose magnitude is at least the given sum.
			System.Text.StringBuilder queryBuilder = new System.Text.StringBuilder();
			string selectPart = "SELECT T.* FROM AccountTransaction T ";
			// The derived table lists claims from registries whose queue is 11, 12, 13, 14 or 15.
			// The LEFT JOIN leaves SUB.claim_id null for a transaction linked to any other claim.
			string joinPart = "LEFT JOIN (";
			joinPart += "SELECT CC.claim_id FROM CreditorClaim CC ";
			joinPart += "INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id ";
			joinPart += "WHERE CR.queue IN (11,12,13,14,15)";
			joinPart += ") SUB ON SUB.claim_id = T.cur_claim_id ";
			string wherePart = "WHERE T.outcome_is_confirmed = FALSE ";
			wherePart += "AND T.transaction_type = 2 ";
			// With @amount set to -abs(sum), a stored -700 passes for a sum of 500 (-700 <= -500)
			// but -300 does not. So only outgoing rows at least as large as the sum are returned.
			wherePart += "AND T.amount <= @amount ";
			wherePart += "AND T.account_id = @account_id ";
			// Rows dated after the statement day are excluded, while earlier ones stay candidates.
			wherePart += "AND T.payment_date <= @payment_date ";
			// A row passes if it is linked to no claim, or to a claim found in SUB. A row linked
			// to a claim in any other queue has a null SUB.claim_id and fails.
			wherePart += "AND (T.cur_claim_id IS NULL OR T.cur_claim_id = SUB.claim_id) ";
			queryBuilder.Append(selectPart);
			queryBuilder.Append(joinPart);
			queryBuilder.Append(wherePart);
			OBVEVO.Data.AccountDS transactions = new OBVEVO.Data.AccountDS();
			try
			{
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = queryBuilder.ToString();
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@amount", System.Data.DbType.Currency, -1 * System.Math.Abs(sum));
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@account_id", System.Data.DbType.Guid, accountId);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@payment_date", System.Data.DbType.DateTime, date.Date);
					// Here the adapter is created inside the using block after the command, and
					// given that command as its SelectCommand.
					System.Data.IDbDataAdapter adapter = GARTARO.Data.CS.Common.CreateDataAdapter(connection);
					adapter.TableMappings.Add("Table", "AccountTransaction");
					adapter.SelectCommand = command;
					adapter.Fill(transactions);
					this.MakeAmountsPositive(transactions);
				}
			}
			catch (System.Exception ex)
			{
				throw new System.Exception("Произошла ошибка при получении неподтверждённых расходов по сумме и учётной группе", ex);
			}
			// Reached only when Fill succeeded. An empty table means no unconfirmed outgoing row
			// fits.
			return transactions;
		}
		/// <summary>
		/// Получить неподтверждённое списание в БД.
		/// </summary>
		/// <param name="sum">Сумма списания.</param>
		/// <param name="date">Дата платежа.</param>
		/// <param name="accountId">ID учётной группы.</param>
		/// <param name="payerInn">ИНН.</param>
		/// <returns>БД с поступлениями/списаниями.</returns>
		public OBVEVO.Data.AccountDS GetUnconfirmedOutcomesByInn(decimal sum, System.DateTime date, System.Guid accountId, string payerInn)
		{
			// Same query as GetUnconfirmedOutcomes plus a payer_inn equality, so only rows of that
			// payer are candidates.
			System.Text.StringBuilder queryBuilder = new System.Text.StringBuilder();
			string selectPart = "SELECT T.* FROM AccountTransaction T ";
			string joinPart = "LEFT JOIN (";
			joinPart += "SELECT CC.claim_id FROM CreditorClaim CC ";
			joinPart += "INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id ";
			joinPart += "WHERE CR.queue IN (11,12,13,14,15)";
			joinPart += ") SUB ON SUB.claim_id = T.cur_claim_id ";
			string wherePart = "WHERE T.outcome_is_confirmed = FALSE ";
			wherePart += "AND T.transaction_type = 2 ";
			wherePart += "AND T.amount <= @amount ";
			wherePart += "AND T.account_id = @account_id ";
			wherePart += "AND T.payment_date <= @payment_date ";
			wherePart += "AND T.payer_inn = @payer_inn ";
			wherePart += "AND (T.cur_claim_id IS NULL OR T.cur_claim_id = SUB.claim_id) ";
			queryBuilder.Append(selectPart);
			queryBuilder.Append(joinPart);
			queryBuilder.Append(wherePart);
			OBVEVO.Data.AccountDS transactions = new OBVEVO.Data.AccountDS();
			try
			{
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = queryBuilder.ToString();
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@amount", System.Data.DbType.Currency, -1 * System.Math.Abs(sum));
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@account_id", System.Data.DbType.Guid, accountId);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@payment_date", System.Data.DbType.DateTime, date.Date);
					// The INN passes through DbValue like the text parameters of
					// FindDuplicateTransactionsWithInn.
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@payer_inn", System.Data.DbType.String, GARTARO.Data.CS.Common.DbValue(payerInn));
					System.Data.IDbDataAdapter adapter = GARTARO.Data.CS.Common.CreateDataAdapter(connection);
					adapter.TableMappings.Add("Table", "AccountTransaction");
					adapter.SelectCommand = command;
					adapter.Fill(transactions);
					this.MakeAmountsPositive(transactions);
				}
			}
			catch (System.Exception ex)
			{
				throw new System.Exception("Произошла ошибка при получении неподтверждённых расходов по сумме и учётной группе и ИНН", ex);
			}
			return transactions;
		}
		/// <summary>
		/// Сделать суммы в таблице положительными.
		/// </summary>
		/// <param name="transactions">БД с транзакциями.</param>
		private void MakeAmountsPositive(OBVEVO.Data.AccountDS transactions)
		{
			// Rows with a null amount are left null, and every other row is made non-negative.
			foreach (OBVEVO.Data.AccountDS.AccountTransactionRow row in transactions.AccountTransaction)
			{
				if (!row.IsamountNull())
				{
					// Math.Abs maps -700 to 700 and leaves positive amounts unchanged.
					row.amount = System.Math.Abs(row.amount);
				}
			}
			// AcceptChanges marks the rows unchanged, so the sign flip is not treated as a pending
			// edit if this dataset is later given to an adapter update.
			transactions.AccountTransaction.AcceptChanges();
		}
		#endregion
		#region Работа со справочными данными
		/// <summary>
		/// Получить из БД коллекцию категорий.
		/// </summary>
		/// <param name="categoryType">Тип учётной группы.</param>
		/// <returns></returns>
		public IEnumerable<string> GetAccountCategoryNames(string categoryType)
		{
			// Returns a list in category_name order. An unknown category type gives an empty list,
			// never null.
			System.Collections.Generic.List<string> names = new System.Collections.Generic.List<string>();
			string query = "SELECT category_name FROM AccountCategory WHERE category_type = @category_type ORDER BY category_name";
			System.Data.IDataReader reader = null;
			try
			{
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = query;
					GARTARO.Data.CS.Common.AddParameter(command, "@category_type", categoryType);
					using (reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							object value = reader.GetValue(0);
							// Null and DBNull values are skipped, so only real names are added.
							// Duplicate names in the table appear as many times as they occur.
							if (value != null)
							{
								if (value != System.DBNull.Value)
								{
									names.Add(value.ToString());
								}
							}
						}
					}
				}
				return names;
			}
			catch (System.Exception ex)
			{
				if (reader != null && reader.IsClosed)
				{
					reader.Close();
				}
				// Wraps the failure in DAOException, unlike the plain Exception used by the
				// contact and transaction methods.
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при получении списка категорий", ex);
			}
		}
		/// <summary>
		/// Получить счета должника по ID процедуры.
		/// </summary>
		/// <param name="manprocId">ID процедуры.</param>
		/// <returns>БД со счетами должника и связанными контрагентами.</returns>
		public OBVEVO.Data.DeptorAccountDS GetDeptorAccounts(System.Guid manprocId)
		{
			// Joins each debtor account to the contact named by account_contact_id, whose lastname
			// becomes the _bank_name column. It reaches the procedure through deptor_id and leaves
			// out closed accounts. An account without a matching contact row is dropped by the
			// inner join.
			string query = "SELECT DA.deptor_account_id, DA.is_close, DA.is_active, DA.account_contact_id, DA.deptor_id, DA.account_type, DA.account, C.lastname AS _bank_name FROM (DeptorAccount DA INNER JOIN Contact C ON C.contact_id = DA.account_contact_id) INNER JOIN ManagerProcedure MP ON MP.deptor_id = DA.deptor_id WHERE MP.manproc_id = @manproc_id AND DA.is_close = FALSE";
			try
			{
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = query;
					GARTARO.Data.CS.Common.AddParameter(command, "@manproc_id", manprocId);
					OBVEVO.Data.DeptorAccountDS accounts = new OBVEVO.Data.DeptorAccountDS();
					System.Data.IDbDataAdapter adapter = GARTARO.Data.CS.Common.CreateDataAdapter(connection);
					// Maps the result onto the typed DeptorAccount table of the new dataset.
					adapter.TableMappings.Add("Table", "DeptorAccount");
					adapter.SelectCommand = command;
					adapter.Fill(accounts);
					return accounts;
				}
			}
			catch (System.Exception ex)
			{
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при получении счетов должника", ex);
			}
		}
		/// <summary>
		/// Получить учётные группы по ID процедуры.
		/// </summary>
		/// <param name="manprocId">ID процедуры.</param>
		/// <returns>БД с учётными группами.</returns>
		public OBVEVO.Data.AccountDS GetAccounts(System.Guid manprocId)
		{
			// Returns every Account row of the procedure with all its columns. No match gives an
			// empty table.
			string query = "SELECT * FROM Account WHERE manproc_id = @manproc_id";
			try
			{
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = query;
					GARTARO.Data.CS.Common.AddParameter(command, "@manproc_id", manprocId);
					OBVEVO.Data.AccountDS accounts = new OBVEVO.Data.AccountDS();
					System.Data.IDbDataAdapter adapter = GARTARO.Data.CS.Common.CreateDataAdapter(connection);
					adapter.TableMappings.Add("Table", "Account");
					adapter.SelectCommand = command;
					adapter.Fill(accounts);
					return accounts;
				}
			}
			catch (System.Exception ex)
			{
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при получении учётных групп", ex);
			}
		}
		/// <summary>
		/// Получить ID типа процедуры по ID процедуры.
		/// </summary>
		/// <param name="manprocId">ID встроенной процедуры.</param>
		/// <returns>ID типа процедуры.</returns>
		public System.Guid GetProcedureType(System.Guid manprocId)
		{
			System.Text.StringBuilder query = new System.Text.StringBuilder();
			// Reads the procedure's list entry with procedure_id in column 0, parent_id in column
			// 1 and the custom flag in column 2.
			query.Append("SELECT P.procedure_id, P.parent_id, P.custom FROM ManagerProcedure MP ");
			query.Append("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");
			query.Append("WHERE MP.manproc_id = @manproc_id");
			try
			{
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = query.ToString();
					GARTARO.Data.CS.Common.AddParameter(command, "@manproc_id", manprocId);
					command.ExecuteScalar();
					using (System.Data.IDataReader reader = command.ExecuteReader())
					{
						if (reader.Read())
						{
							// For a custom procedure the type is its parent_id, so a custom entry
							// with parent P yields P. Otherwise the procedure's own procedure_id
							// is the type.
							if (reader.GetBoolean(2))
							{
								if (!reader.IsDBNull(1))
								{
									return reader.GetGuid(1);
								}
							}
							else
							{
								return reader.GetGuid(0);
							}
						}
					}
					// Reached when no row exists or a custom entry has a null parent_id. The catch
					// below wraps this ArgumentException in DAOException as well.
					throw new System.ArgumentException("Тип процедуры для заданного идентификатора процедуры не найден.");
				}
			}
			catch (System.Exception ex)
			{
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при получении типа процедуры, по идентификатору процедуры", ex);
			}
		}
		#endregion
		#region Работа с текущими требованиями
		/// <summary>
		/// Получить список текущих требований.
		/// </summary>
		/// <param name="inn">ИНН.</param>
		/// <param name="sum">Сумма.</param>
		/// <param name="date">Дата.</param>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		/// <returns>Коллекция текущих требований.</returns>
		public System.Collections.Generic.IList<global::App.Contacts.ClaimInfo> GetCurrentClaims(string inn, decimal sum, System.DateTime date, System.Guid manprocId)
		{
			System.Data.IDbTransaction transaction = null;
			System.Collections.Generic.Dictionary<System.Guid, decimal> paidSums = null;
			System.Collections.Generic.List<global::App.Contacts.ClaimInfo> claims = null;
			try
			{
				// Both reads share one ReadCommitted transaction, so the connection must already
				// be open.
				transaction = connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
				claims = this.LoadCurrentClaims(inn, sum, date, manprocId, transaction);
				paidSums = this.GetPaidSumsByClaim(manprocId, transaction);
				// Commit only ends the transaction, because both calls inside it only read.
				transaction.Commit();
			}
			catch (System.Exception ex)
			{
				if (transaction != null)
				{
					// Rollback runs only if BeginTransaction succeeded and returned a transaction.
					transaction.Rollback();
				}
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при получении текущий требований по процедуре, инн, сумме и дате.", ex);
			}
			// Walks backwards so RemoveAt does not shift items not yet visited. Each claim's Sum
			// becomes its unpaid rest, and claims whose rest is below the requested sum are
			// dropped. For example, a 10000 claim with 7000 paid leaves 3000, which is removed for
			// a sum of 5000 but kept for 2500.
			for (int index = claims.Count - 1; index >= 0; index--)
			{
				if (paidSums.ContainsKey(claims[index].ClaimId))
				{
					claims[index].Sum -= paidSums[claims[index].ClaimId];
				}
				if (claims[index].Sum < sum)
				{
					claims.RemoveAt(index);
				}
			}
			return claims;
		}
		/// <summary>
		/// Получить список текущих требований.
		/// </summary>
		/// <param name="inn">ИНН.</param>
		/// <param name="sum">Сумма.</param>
		/// <param name="date">Дата.</param>
		/// <param name="manprocId">Идентификатор процедуры.</param>
		/// <param name="transaction"></param>
		/// <returns>Коллекция текущих требований.</returns>
		private System.Collections.Generic.List<global::App.Contacts.ClaimInfo> LoadCurrentClaims(string inn, decimal sum, System.DateTime date, System.Guid manprocId, System.Data.IDbTransaction transaction)
		{
			// Selects claims of this procedure from registries in queues 11 to 15 whose creditor
			// contact has this INN. Each claim's full claim_sum must be at least the sum and its
			// claim_date not after the date. Payments are subtracted later by GetCurrentClaims.
			System.Text.StringBuilder query = new System.Text.StringBuilder();
			query.Append("SELECT CC.*, CR.contact_id, C.lastname, C.firstname, C.middlename, C.type_id FROM (CreditorClaim CC ");
			query.Append("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id) ");
			query.Append("INNER JOIN Contact C ON C.contact_id = CR.contact_id ");
			query.Append("WHERE CR.manproc_id = @manproc_id AND C.inn = @inn AND CR.queue IN (11,12,13,14,15) AND CC.claim_sum >= @claim_sum AND CC.claim_date <= @claim_date");
			System.Collections.Generic.List<global::App.Contacts.ClaimInfo> claims = new System.Collections.Generic.List<global::App.Contacts.ClaimInfo>();
			try
			{
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = query.ToString();
					// Runs inside the transaction GetCurrentClaims opened, which some providers
					// require once a transaction is active on the connection.
					command.Transaction = transaction;
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@manproc_id", System.Data.DbType.Guid, manprocId);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@inn", System.Data.DbType.String, inn);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@claim_sum", System.Data.DbType.Currency, sum);
					// The date keeps its time of day, unlike the transaction queries, so a
					// claim_date later than that exact moment is excluded.
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@claim_date", System.Data.DbType.DateTime, date);
					using (System.Data.IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							global::App.Contacts.ClaimInfo claim = new global::App.Contacts.ClaimInfo();
							// Name parts start empty and typeId starts as Guid.Empty, which
							// differs from individualTypeId. So a missing type_id makes the name
							// fall back to lastname.
							System.Guid typeId = System.Guid.Empty;
							string lastname = "";
							string firstname = "";
							string middlename = "";
							// Columns are matched by name, so extra columns from CC.* fall through
							// the switch unused. NULL columns are skipped and keep their defaults.
							for (int field = 0; field < reader.FieldCount; field++)
							{
								if (!reader.IsDBNull(field))
								{
									switch (reader.GetName(field))
									{
										case "claim_id":
											claim.ClaimId = reader.GetGuid(field);
											// continue moves to the next field of the for loop; it
											// does not merely leave the switch.
											continue;
										case "commitment":
											claim.Commitment = reader.GetString(field);
											continue;
										case "claim":
											claim.ClaimReason = reader.GetString(field);
											continue;
										case "claim_sum":
											claim.Sum = reader.GetDecimal(field);
											continue;
										case "claim_date":
											claim.ClaimDate = reader.GetDateTime(field);
											continue;
										case "contact_id":
											claim.ContactId = reader.GetGuid(field);
											continue;
										case "lastname":
											lastname = reader.GetString(field);
											continue;
										case "firstname":
											firstname = reader.GetString(field);
											continue;
										case "middlename":
											middlename = reader.GetString(field);
											continue;
										case "type_id":
											typeId = reader.GetGuid(field);
											continue;
									}
								}
							}
							// Built after all fields are read, because the name needs type_id and
							// all three name parts together.
							claim.ContactName = this.BuildContactName(typeId, lastname, firstname, middlename);
							claims.Add(claim);
						}
					}
				}
			}
			catch (System.Exception ex)
			{
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при получении текущий требований по процедуре, инн, сумме и дате.", ex);
			}
			return claims;
		}
		/// <summary>
		/// Получить имя контрагента текущего требования.
		/// </summary>
		/// <param name="contactTypeId">Тип контрагента.</param>
		/// <param name="lastname">Фамилия физ. лица или наименование.</param>
		/// <param name="firstname">Имя физ. лица.</param>
		/// <param name="middlename">Отчество физ. лица.</param>
		/// <returns>Имя контрагента.</returns>
		private string BuildContactName(System.Guid contactTypeId, string lastname, string firstname, string middlename)
		{
			// Only the individualTypeId type gets a name joined from parts. Every other type
			// returns lastname as given, untrimmed and possibly null or empty.
			if (contactTypeId == individualTypeId)
			{
				string name = "";
				// Non-empty parts are trimmed and joined with single spaces, and empty parts are
				// skipped. For example, lastname "A ", firstname "" and middlename " C" give "A
				// C".
				if (!string.IsNullOrEmpty(lastname))
				{
					name = lastname.Trim();
				}
				if (!string.IsNullOrEmpty(firstname))
				{
					name = name + " " + firstname.Trim();
				}
				if (!string.IsNullOrEmpty(middlename))
				{
					name = name + " " + middlename.Trim();
				}
				// Removes the leading space left when lastname is empty, so " B" becomes "B".
				name = name.Trim();
				return name;
			}
			return lastname;
		}
		/// <summary>
		/// Получить суммы погашений текущих требований кредиторов.
		/// </summary>
		/// <param name="manprocId">ID процедуры.</param>
		/// <param name="transaction">Транзакция.</param>
		/// <returns>Коллекция сумм погашений, в которой ключём является ID требования.</returns>
		private System.Collections.Generic.Dictionary<System.Guid, decimal> GetPaidSumsByClaim(System.Guid manprocId, System.Data.IDbTransaction transaction)
		{
			// Sums sum_paid per claim over history rows whose root_id equals hist_id, limited to
			// this procedure's registries in queues 11 to 15. Claims with no such rows are absent
			// from the dictionary and keep their full sum.
			System.Text.StringBuilder query = new System.Text.StringBuilder();
			query.Append("SELECT CC.claim_id, SUM(CCH.sum_paid) AS sum_paid FROM (CreditorClaimHistory CCH ");
			query.Append("INNER JOIN CreditorClaim CC ON CCH.claim_id = CC.claim_id) ");
			query.Append("INNER JOIN CreditorRegistry CR ON CC.registry_id = CR.registry_id ");
			query.Append("WHERE CR.manproc_id = @manproc_id AND CCH.root_id = CCH.hist_id AND CR.queue IN (11,12,13,14,15) ");
			query.Append("GROUP BY CC.claim_id");
			System.Collections.Generic.Dictionary<System.Guid, decimal> paidSums = new System.Collections.Generic.Dictionary<System.Guid, decimal>();
			try
			{
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = query.ToString();
					command.Transaction = transaction;
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@manproc_id", System.Data.DbType.Guid, manprocId);
					using (System.Data.IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							// Direct casts need the provider to return a Guid and a decimal for
							// these columns.
							System.Guid claimId = (System.Guid)reader["claim_id"];
							decimal sumPaid = (decimal)reader["sum_paid"];
							// GROUP BY yields one row per claim_id, so Add never meets a duplicate
							// key.
							paidSums.Add(claimId, sumPaid);
						}
					}
				}
			}
			catch (System.Exception ex)
			{
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при получении сумм погашений по текущим требованиям.", ex);
			}
			return paidSums;
		}
		/// <summary>
		/// Получить данные о текущем требовании.
		/// </summary>
		/// <param name="claimId">ID требования.</param>
		/// <returns>Данные о текущем требовании.</returns>
		public GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps.ClaimDetails GetClaimDetails(System.Guid claimId)
		{
			// Loads one claim with its queue and creditor. If no claim has this id, details stays
			// null and the follow-up queries below are skipped.
			System.Text.StringBuilder query = new System.Text.StringBuilder();
			query.Append("SELECT CC.claim_date, CC.claim_sum, CC.commitment, CC.claim, CR.queue, ");
			query.Append("C.lastname, C.firstname, C.middlename, C.type_id FROM (CreditorClaim CC ");
			query.Append("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id) ");
			query.Append("INNER JOIN Contact C ON C.contact_id = CR.contact_id ");
			query.Append("WHERE CC.claim_id = @claim_id");
			GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps.ClaimDetails details = null;
			// Kept outside the reader so GetClaimNumber can use it after the first command has
			// been disposed.
			int queue = 0;
			try
			{
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = query.ToString();
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@claim_id", System.Data.DbType.Guid, claimId);
					using (System.Data.IDataReader reader = command.ExecuteReader())
					{
						if (reader.Read())
						{
							string lastname = null;
							string firstname = null;
							string middlename = null;
							System.Guid typeId;
							typeId = default;
							details = new GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps.ClaimDetails();
							for (int field = 0; field < reader.FieldCount; field++)
							{
								if (!reader.IsDBNull(field))
								{
									switch (reader.GetName(field))
									{
										case "claim_date":
											details.ClaimDate = reader.GetDateTime(field);
											continue;
										case "claim_sum":
											details.ClaimSum = reader.GetDecimal(field);
											continue;
										case "commitment":
											details.Commitment = reader.GetString(field);
											continue;
										case "claim":
											details.ClaimReason = reader.GetString(field);
											continue;
										case "queue":
											// Convert.ToInt32 accepts whichever numeric type the
											// provider returns for queue.
											queue = System.Convert.ToInt32(reader.GetValue(field));
											continue;
										case "lastname":
											lastname = reader.GetString(field);
											continue;
										case "firstname":
											firstname = reader.GetString(field);
											continue;
										case "middlename":
											middlename = reader.GetString(field);
											continue;
										case "type_id":
											typeId = reader.GetGuid(field);
											continue;
									}
								}
							}
							details.CreditorName = this.BuildContactName(typeId, lastname, firstname, middlename);
						}
					}
				}
			}
			catch (System.Exception ex)
			{
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при загрузке требования по идентификатору.", ex);
			}
			if (details != null)
			{
				// Runs as a separate command after the first reader has closed. The number is the
				// claim's 1-based place by claim_date among claims of the same queue and
				// procedure.
				details.Number = this.GetClaimNumber(claimId, queue);
			}
			if (details != null)
			{
				// A second separate command loads the payment rows for this claim.
				System.Collections.Generic.List<GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps.PaymentHistoryEntry> histories = GetClaimHistories(claimId);
				if (histories != null)
				{
					// Sorts the payments by date ascending, so the running rest follows payment
					// order rather than database order.
					histories = System.Linq.Enumerable.ToList(System.Linq.Enumerable.OrderBy(histories, item => item.DatePaid));
					// Each entry's RestSum is the claim sum minus every payment up to and
					// including that entry. A 1000 claim paid 300 and then 200 gives rests of 700
					// and 500.
					decimal restSum = details.ClaimSum;
					foreach (GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps.PaymentHistoryEntry history in histories)
					{
						restSum -= history.SumPaid;
						history.RestSum = restSum;
					}
					details.Histories = histories;
				}
			}
			return details;
		}
		/// <summary>
		/// Получить номер текущего требования.
		/// </summary>
		/// <param name="claimId">ID требования.</param>
		/// <param name="queue">Очередь.</param>
		/// <returns>Номер текущего требования.</returns>
		private int GetClaimNumber(System.Guid claimId, int queue)
		{
			System.Text.StringBuilder query = new System.Text.StringBuilder();
			// Lists claims of the same queue within the procedure that owns claimId, ordered by
			// claim_date. The subquery finds that procedure from the claim itself.
			query.Append("SELECT claim_id FROM CreditorClaim CC ");
			query.Append("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id ");
			query.Append("WHERE CR.queue = @queue ");
			query.Append("AND CR.manproc_id IN (SELECT CR2.manproc_id FROM CreditorClaim CC2 ");
			query.Append("INNER JOIN CreditorRegistry CR2 ON CR2.registry_id = CC2.registry_id ");
			query.Append("WHERE CC2.claim_id = @claim_id) ");
			query.Append("ORDER BY CC.claim_date");
			try
			{
				int number = 0;
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = query.ToString();
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@queue", System.Data.DbType.Int32, queue);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@claim_id", System.Data.DbType.Guid, claimId);
					using (System.Data.IDataReader reader = command.ExecuteReader())
					{
						System.Guid currentId = System.Guid.Empty;
						// Counts rows in claim_date order up to and including the wanted claim, so
						// the result is its 1-based position within the queue of its procedure. If the claim is not
						// in the result, the count equals the number of rows read. It is 0 when
						// the queue has no claims.
						while (reader.Read() && currentId != claimId)
						{
							currentId = reader.GetGuid(0);
							number++;
						}
					}
				}
				return number;
			}
			catch (System.Exception ex)
			{
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при подсчёте номера текущего требования.", ex);
			}
		}
		/// <summary>
		/// Получить погашения текущего требования.
		/// </summary>
		/// <param name="claimId">ID требования.</param>
		/// <returns>Коллекция погашений требований.</returns>
		private System.Collections.Generic.List<GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps.PaymentHistoryEntry> GetClaimHistories(System.Guid claimId)
		{
			// Loads every history row of the claim whose root_id equals hist_id, the same row
			// filter GetPaidSumsByClaim sums over.
			System.Text.StringBuilder query = new System.Text.StringBuilder();
			query.Append("SELECT sum_paid, date_paid FROM CreditorClaimHistory ");
			query.Append("WHERE claim_id = @claim_id AND root_id = hist_id");
			System.Collections.Generic.List<GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps.PaymentHistoryEntry> histories = new System.Collections.Generic.List<GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps.PaymentHistoryEntry>();
			try
			{
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = query.ToString();
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@claim_id", System.Data.DbType.Guid, claimId);
					using (System.Data.IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps.PaymentHistoryEntry history = new GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps.PaymentHistoryEntry();
							for (int field = 0; field < reader.FieldCount; field++)
							{
								// NULL fields keep the entry's defaults. Rows come back in no set
								// order, and GetClaimDetails sorts them.
								if (!reader.IsDBNull(field))
								{
									switch (reader.GetName(field))
									{
										case "sum_paid":
											history.SumPaid = reader.GetDecimal(field);
											continue;
										case "date_paid":
											history.DatePaid = reader.GetDateTime(field);
											continue;
									}
								}
							}
							histories.Add(history);
						}
					}
				}
				return histories;
			}
			catch (System.Exception ex)
			{
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при загрузке погашений по идентификатору требования.", ex);
			}
		}
		#endregion
		/// <summary>
		/// Создать запись о контрагенте в БД.
		/// </summary>
		/// <param name="contactRow">Строка данных о контрагенте.</param>
		/// <param name="transaction">Текущая транзакция.</param>
		public void InsertContact(OBVEVO.Data.ContactDS.ContactRow contactRow, System.Data.IDbTransaction transaction = null)
		{
			// Inserts one Contact row from the typed row's values. No id is generated here, so
			// contact_id must already be set on the row.
			string query = "\r\nINSERT INTO Contact (\r\n  contact_id, inn, lastname, firstname,\r\n  middlename, type_id, kpp, sex\r\n) VALUES (\r\n  @contact_id, @inn, @lastname, @firstname,\r\n  @middlename, @type_id, @kpp, @sex\r\n)";
			// Created before the try so the using block owns it. A failure in CreateCommand itself
			// therefore escapes without the DAOException wrapper.
			System.Data.IDbCommand command = connection.CreateCommand();
			try
			{
				using (command)
				{
					command.CommandText = query;
					// A null transaction runs the insert on its own. Passing one ties the insert
					// to the caller's commit or rollback.
					command.Transaction = transaction;
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@contact_id", System.Data.DbType.Guid, contactRow.contact_id);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@inn", System.Data.DbType.String, contactRow.inn);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@lastname", System.Data.DbType.String, contactRow.lastname);
					// Only firstname and middlename pass through DbValue. The other values go in
					// exactly as read from the row.
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@firstname", System.Data.DbType.String, GARTARO.Data.CS.Common.DbValue(contactRow.firstname));
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@middlename", System.Data.DbType.String, GARTARO.Data.CS.Common.DbValue(contactRow.middlename));
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@type_id", System.Data.DbType.Guid, contactRow.type_id);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@kpp", System.Data.DbType.String, contactRow.kpp);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@sex", System.Data.DbType.Boolean, contactRow.sex);
					command.ExecuteNonQuery();
				}
			}
			catch (System.Exception ex)
			{
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при создании записей о контрагентах из импорта банковской выписки.", ex);
			}
		}
		/// <summary>
		/// Создать запись в журнале действий пользователя в БД.
		/// </summary>
		/// <param name="manprocId">ID процедуры.</param>
		/// <param name="authorId">ID автора (пользователя).</param>
		/// <param name="contactRow">Строка данных о контрагенте.</param>
		/// <param name="transaction">Текущая транзакция.</param>
		public void InsertContactLog(System.Guid manprocId, System.Guid authorId, OBVEVO.Data.ContactDS.ContactRow contactRow, System.Data.IDbTransaction transaction = null)
		{
			// Writes one journal row about the contact just created. Giving it the same
			// transaction as InsertContact makes both rows commit or roll back together.
			string query = "\r\nINSERT INTO Logs (\r\n  logs_id, date_change, act_event, author,\r\n  manproc_id, description, name_section, id_record,\r\n  name_table\r\n) VALUES (\r\n  @logs_id, @date_change, @act_event, @author,\r\n  @manproc_id, @description, @name_section, @id_record,\r\n  @name_table\r\n)";
			try
			{
				using (System.Data.IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = query;
					command.Transaction = transaction;
					// Each entry gets a fresh id, and the change time is the local current time.
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@logs_id", System.Data.DbType.Guid, System.Guid.NewGuid());
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@date_change", System.Data.DbType.DateTime, System.DateTime.Now);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@act_event", System.Data.DbType.String, "Создана запись Контрагент");
					// authorId goes through DbValue, while manprocId is passed directly.
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@author", System.Data.DbType.Guid, GARTARO.Data.CS.Common.DbValue(authorId));
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@manproc_id", System.Data.DbType.Guid, manprocId);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@description", System.Data.DbType.String, this.BuildContactDescription(contactRow));
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@name_section", System.Data.DbType.String, "Контрагенты");
					// id_record holds the contact's id and name_table is "Contact", linking the
					// entry to the inserted row.
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@id_record", System.Data.DbType.Guid, contactRow.contact_id);
					GARTARO.Data.CS.Common.AddTypedParameter(command, "@name_table", System.Data.DbType.String, "Contact");
					command.ExecuteNonQuery();
				}
			}
			catch (System.Exception ex)
			{
				throw new GARTARO.Data.CS.DAOException("Произошла ошибка при создании записи в журнале действий пользователя о создании контрагента.", ex);
			}
		}
		/// <summary>
		/// Создать описание контрагента для журнала.
		/// </summary>
		/// <param name="contact">ДиС контрагента.</param>
		/// <returns>Описание контрагента для журнала.</returns>
		private string BuildContactDescription(OBVEVO.Data.ContactDS.ContactRow contact)
		{
			// Produces "Контрагент: X, Наименование: X", followed by ", ИНН: …" and ", КПП: …"
			// only when those values are non-empty.
			System.Text.StringBuilder description = new System.Text.StringBuilder();
			if (contact.type_id == individualTypeId)
			{
				// Parts are joined with spaces and only the ends are trimmed. So, unlike
				// BuildContactName, an empty firstname leaves two spaces between lastname and
				// middlename.
				string fullName = (contact.lastname + " " + contact.firstname + " " + contact.middlename).Trim();
				description.AppendFormat("Контрагент: {0}", fullName);
				description.AppendFormat(", Наименование: {0}", fullName);
			}
			else
			{
				// For every other type the lastname alone serves as both the contact and the name,
				// untrimmed.
				description.AppendFormat("Контрагент: {0}", contact.lastname);
				description.AppendFormat(", Наименование: {0}", contact.lastname);
			}
			if (!string.IsNullOrEmpty(contact.inn))
			{
				description.AppendFormat(", ИНН: {0}", contact.inn);
			}
			if (!string.IsNullOrEmpty(contact.kpp))
			{
				description.AppendFormat(", КПП: {0}", contact.kpp);
			}
			return description.ToString();
		}
	}
}
