/*
 * Stores and loads creditor representative records over an IDbConnection, building every SQL text
 * by concatenating StringTable fragments. Insert writes the object into a new row of a typed
 * CreditorDataSet with WriteToRow and pushes it through the inherited data adapter, whose
 * parameters take their values from row columns. The four read methods share one query prefix and
 * differ only in the last filter fragment and parameters. Each fills a fresh dataset and converts
 * every row with ToRepresentative. Update and Remove execute their commands directly. Every method
 * logs a failure and rethrows it wrapped in a plain Exception, with the original as inner
 * exception.
 */
using App.ClaimQueries;
using App.Messages;
using App.Resources;
using log4net;
using Reports;
using OBVEVO.Domain.CreditorMeetings;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace App.Records
{
	/// <summary>
	/// Полностью типизированный адаптер для работы со сведениями о представителях кредиторов.
	/// </summary>
	public class CreditorRepresentativeAdapter : DbAdapterBase, ICreditorRepresentativeRepository
	{
		#region Конструкторы

		/// <summary>
		/// Создает экземпляр адаптера.
		/// </summary>
		public CreditorRepresentativeAdapter(IDbConnection connection) : base(connection) {
			// Adds a source-to-dataset table mapping to the inherited adapter, which the Fill and
			// Update calls in this class apply when matching result sets and rows to dataset
			// tables.
			adapter.TableMappings.Add(StringTable.ui(), StringTable.aSc());
		}

		#endregion

		#region Конкурсные кредиторы

		#region Коллекции

		/// <summary>
		/// One logger shared by all instances; each catch block writes the failure here before
		/// wrapping it.
		/// </summary>
		static readonly ILog log = LogManager.GetLogger(typeof(CreditorRepresentativeAdapter));


		#endregion
		

		#region Команды и запросы

		/// <summary>
		/// Добавляет новые сведения о представителе кредитора.
		/// </summary>
		/// <param name="creditorRepresentative">Добавляемые данные о представителе кредитора.</param>
		/// <param name="transaction">Транзакция, в рамках которой выполняется операция.</param>
		/// <returns>Идентификатор созданной записи.</returns>
		public Guid Insert(CreditorRepresentative creditorRepresentative, IDbTransaction transaction) {
			// Insert text is assembled from sixteen fragments; the parameters bound below must
			// match the names it uses.
			var query = new StringBuilder();
			query.Append(StringTable.cuw());
			query.Append(StringTable.dVK());
			query.Append(StringTable.dku());
			query.Append(StringTable.dVk());
			query.Append(StringTable.dVL());
			query.Append(StringTable.dkv());
			query.Append(StringTable.dVl());
			query.Append(StringTable.dVM());
			query.Append(StringTable.dLf());
			query.Append(StringTable.dVm());
			query.Append(StringTable.dLg());
			query.Append(StringTable.dVN());
			query.Append(StringTable.dVn());
			query.Append(StringTable.dLh());
			query.Append(StringTable.dVO());
			query.Append(StringTable.dVo());

			// A fresh dataset per call, so the only row adapter.Update sees is the one added here.
			CreditorDataSet tbl = new CreditorDataSet();
			try {
				using (adapter.InsertCommand = connection.CreateCommand()) {
					CreditorDataSet.CreditorRepresentativeRow row = tbl.CreditorRepresentatives.NewCreditorRepresentativeRow();
					// A new Id is generated and written onto the caller's object before the row is
					// filled, replacing any Id it had; the object keeps this Id even when the
					// insert then fails.
					creditorRepresentative.Id = Guid.NewGuid();
					row.WriteToRow(creditorRepresentative);
					// Adding the row gives it the Added state, which is what makes adapter.Update
					// run InsertCommand for it.
					tbl.CreditorRepresentatives.AddCreditorRepresentativeRow(row);
					adapter.InsertCommand.CommandText = query.ToString();
					adapter.InsertCommand.Transaction = transaction;
					// These parameters carry no values; each names a source column with size 0,
					// and adapter.Update copies the row's column values into them: four guid, two
					// string and one Int32 parameter.
					DbCommandExtensions.AddParameter(adapter.InsertCommand, StringTable.abp(), DbType.Guid, 0, StringTable.DFR(), parameterExtension);
					DbCommandExtensions.AddParameter(adapter.InsertCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747(), parameterExtension);
					DbCommandExtensions.AddParameter(adapter.InsertCommand, StringTable.LocalText680(), DbType.Guid, 0, StringTable.vV(), parameterExtension);
					DbCommandExtensions.AddParameter(adapter.InsertCommand, StringTable.dVP(), DbType.Guid, 0, StringTable.dVp(), parameterExtension);
					DbCommandExtensions.AddParameter(adapter.InsertCommand, StringTable.aAx(), DbType.String, 0, StringTable.Ks(), parameterExtension);
					DbCommandExtensions.AddParameter(adapter.InsertCommand, StringTable.CachedString757(), DbType.Int32, 0, StringTable.CachedString773(), parameterExtension);
					DbCommandExtensions.AddParameter(adapter.InsertCommand, StringTable.aJu(), DbType.String, 0, StringTable.bkX(), parameterExtension);
					// Runs the insert for the single added row inside the given transaction.
					adapter.Update(tbl);
				}
			}
			catch (Exception exc) {
				// Logged, then rethrown as a plain Exception, so callers that catch
				// provider-specific exception types must inspect InnerException.
				log.ErrorFormat(StringTable.dVQ(), exc);
				throw new Exception(StringTable.dVq(), exc);
			}

			// Returns the Id generated above, which is also now set on the argument.
			return creditorRepresentative.Id;
		}

		/// <summary>
		/// Получает сведения о представителях кредиторов.
		/// </summary>
		/// <param name="id">Идентификатор должника.</param>
		/// <returns>Запрошенные данные.</returns>
		public IList<CreditorRepresentative> GetByCreditor(Guid id) {
			// Shares its query prefix with the other three reads; only the last fragment, the
			// filter, differs.
			var query = new StringBuilder();
			query.Append(StringTable.acP());
			query.Append(StringTable.dVK());
			query.Append(StringTable.dku());
			query.Append(StringTable.dVk());
			query.Append(StringTable.dVL());
			query.Append(StringTable.dkv());
			query.Append(StringTable.dVM());
			query.Append(StringTable.cuz());
			query.Append(StringTable.dVR());

			var list = new List<CreditorRepresentative>();
			CreditorDataSet tbl = new CreditorDataSet();
			try {
				// The select command is not given a transaction, unlike the commands in Insert,
				// Update and Remove.
				using (adapter.SelectCommand = connection.CreateCommand()) {
					adapter.SelectCommand.CommandText = query.ToString();
					// The id argument is bound under the same parameter name that
					// GetByMeetingAndRole uses for its debtorId.
					DbCommandExtensions.AddParameterWithValue(adapter.SelectCommand, StringTable.LocalText680(), DbType.Guid, id, parameterExtension);
					adapter.Fill(tbl);
				}
			}
			catch (Exception exc) {
				log.ErrorFormat(StringTable.dVr(), exc);
				throw new Exception(StringTable.dVS(), exc);
			}

			// Conversion happens after the try block, so mapping failures are neither logged nor
			// wrapped; no matching rows gives an empty list, not null.
			foreach (CreditorDataSet.CreditorRepresentativeRow row in tbl.CreditorRepresentatives) {
				list.Add(row.ToRepresentative());
			}

			return list;
		}

		/// <summary>
		/// Получает данные о представителе кредитора.
		/// </summary>
		/// <param name="debtorId">Идентификатор должника.</param>
		/// <param name="invitationId">Идентификатор пришлашения.</param>
		/// <returns>Запрошенные данные.</returns>
		public IList<CreditorRepresentative> GetByMeetingAndRole(Guid debtorId, Guid invitationId) {
			var query = new StringBuilder();
			query.Append(StringTable.acP());
			query.Append(StringTable.dVK());
			query.Append(StringTable.dku());
			query.Append(StringTable.dVk());
			query.Append(StringTable.dVL());
			query.Append(StringTable.dkv());
			query.Append(StringTable.dVM());
			query.Append(StringTable.cuz());
			query.Append(StringTable.dVs());

			var list = new List<CreditorRepresentative>();
			CreditorDataSet tbl = new CreditorDataSet();
			try {
				using (adapter.SelectCommand = connection.CreateCommand()) {
					adapter.SelectCommand.CommandText = query.ToString();
					// Filters by both values; invitationId is bound to the same parameter name
					// that GetByMeeting also uses for it.
					DbCommandExtensions.AddParameterWithValue(adapter.SelectCommand, StringTable.LocalText680(), DbType.Guid, debtorId, parameterExtension);
					DbCommandExtensions.AddParameterWithValue(adapter.SelectCommand, StringTable.dVP(), DbType.Guid, invitationId, parameterExtension);
					adapter.Fill(tbl);
				}
			} catch (Exception exc) {
				log.ErrorFormat(StringTable.dVT(), exc);
				throw new Exception(StringTable.dVt(), exc);
			}

			// Same conversion as GetByCreditor: null guids become Guid.Empty and blank texts get
			// the default strings.
			foreach (CreditorDataSet.CreditorRepresentativeRow row in tbl.CreditorRepresentatives) {
				list.Add(row.ToRepresentative());
			}

			return list;
		}

		/// <summary>
		/// Получает сведения о представителях кредиторов.
		/// </summary>
		/// <param name="manProcId">Идентификатор сообщения о судебном заседании.</param>
		/// <returns>Запрошенные данные.</returns>
		public IList<CreditorRepresentative> GetByDebtor(Guid manProcId) {
			var query = new StringBuilder();
			query.Append(StringTable.acP());
			query.Append(StringTable.dVK());
			query.Append(StringTable.dku());
			query.Append(StringTable.dVk());
			query.Append(StringTable.dVL());
			query.Append(StringTable.dkv());
			query.Append(StringTable.dVM());
			query.Append(StringTable.cuz());
			query.Append(StringTable.amN());

			var list = new List<CreditorRepresentative>();
			CreditorDataSet tbl = new CreditorDataSet();
			try {
				using (adapter.SelectCommand = connection.CreateCommand()) {
					adapter.SelectCommand.CommandText = query.ToString();
					// The only filter value is manProcId, under the same parameter name that
					// GetByMeeting binds it to.
					DbCommandExtensions.AddParameterWithValue(adapter.SelectCommand, StringTable.LocalText649(), DbType.Guid, manProcId, parameterExtension);
					adapter.Fill(tbl);
				}
			}
			catch (Exception exc) {
				log.ErrorFormat(StringTable.dVU(), exc);
				throw new Exception(StringTable.dVu(), exc);
			}

			foreach (CreditorDataSet.CreditorRepresentativeRow row in tbl.CreditorRepresentatives) {
				list.Add(row.ToRepresentative());
			}

			return list;
		}

		/// <summary>
		/// Получает данные о представителе кредитора.
		/// </summary>
		/// <param name="manProcId">Идентификатор сообщения о судебном заседании.</param>
		/// <param name="invitationId">Идентификатор пришлашения.</param>
		/// <returns>Запрошенные данные.</returns>
		public IList<CreditorRepresentative> GetByMeeting(Guid manProcId, Guid invitationId) {
			var query = new StringBuilder();
			query.Append(StringTable.acP());
			query.Append(StringTable.dVK());
			query.Append(StringTable.dku());
			query.Append(StringTable.dVk());
			query.Append(StringTable.dVL());
			query.Append(StringTable.dkv());
			query.Append(StringTable.dVM());
			query.Append(StringTable.cuz());
			query.Append(StringTable.dVV());

			var list = new List<CreditorRepresentative>();
			CreditorDataSet tbl = new CreditorDataSet();
			try {
				using (adapter.SelectCommand = connection.CreateCommand()) {
					adapter.SelectCommand.CommandText = query.ToString();
					// Same two-parameter shape as GetByMeetingAndRole, with manProcId in place of
					// debtorId.
					DbCommandExtensions.AddParameterWithValue(adapter.SelectCommand, StringTable.LocalText649(), DbType.Guid, manProcId, parameterExtension);
					DbCommandExtensions.AddParameterWithValue(adapter.SelectCommand, StringTable.dVP(), DbType.Guid, invitationId, parameterExtension);
					adapter.Fill(tbl);
				}
			}
			catch (Exception exc) {
				log.ErrorFormat(StringTable.dVv(), exc);
				throw new Exception(StringTable.dVW(), exc);
			}

			foreach (CreditorDataSet.CreditorRepresentativeRow row in tbl.CreditorRepresentatives) {
				list.Add(row.ToRepresentative());
			}

			return list;
		}

		/// <summary>
		/// Обновляет сведения о представителе кредитора.
		/// </summary>
		/// <param name="creditorRepresentative">Представитель кредитора.</param>
		/// <param name="transaction">Транзакция, в рамках которой выполняется операция.</param>
		/// <returns>Признак успешности выполнения.</returns>
		public bool Update(CreditorRepresentative creditorRepresentative, IDbTransaction transaction) {
			var query = new StringBuilder();
			// Only FullName, Document and Id are bound below, so no other field of the object is
			// sent by this update.
			query.Append(StringTable.dVw());
			query.Append(StringTable.dlO());
			query.Append(StringTable.dVX());
			query.Append(StringTable.dVx());

			try {
				// Run with ExecuteNonQuery on the adapter's command rather than through
				// adapter.Update, so no dataset is involved.
				using (adapter.UpdateCommand = connection.CreateCommand()) {
					adapter.UpdateCommand.CommandText = query.ToString();
					adapter.UpdateCommand.Transaction = transaction;
					DbCommandExtensions.AddParameterWithValue(adapter.UpdateCommand, StringTable.aAx(), DbType.String, creditorRepresentative.FullName, parameterExtension);
					DbCommandExtensions.AddParameterWithValue(adapter.UpdateCommand, StringTable.aJu(), DbType.String, creditorRepresentative.Document, parameterExtension);
					DbCommandExtensions.AddParameterWithValue(adapter.UpdateCommand, StringTable.abp(), DbType.Guid, creditorRepresentative.Id, parameterExtension);
					// The affected row count is ignored: an Id matching no row still returns true,
					// and false is never returned because errors throw.
					adapter.UpdateCommand.ExecuteNonQuery();
					return true;
				}
			}
			catch (Exception exc) {
				log.ErrorFormat(StringTable.dVY(), exc);
				throw new Exception(StringTable.dVy(), exc);
			}
		}

		/// <summary>
		/// Удаляет информации о представителе кредитора.
		/// </summary>
		/// <param name="id">Id удаляемой записи.</param>
		/// <param name="transaction">Транзакция, в рамках которой выполняется операция.</param>
		/// <returns>Признак успешности выполнения.</returns>
		public bool Remove(Guid id, IDbTransaction transaction) {
			var query = new StringBuilder();
			// Delete text from three fragments, filtered by the parameter name that Update also
			// uses for Id.
			query.Append(StringTable.dVZ());
			query.Append(StringTable.Clk());
			query.Append(StringTable.dVz());
			try {
				// A standalone command, not one of the adapter's, disposed after execution.
				using (var command = connection.CreateCommand()) {
					command.Transaction = transaction;
					command.CommandText = query.ToString();
					DbCommandExtensions.AddParameterWithValue(command, StringTable.abp(), DbType.Guid, id, parameterExtension);
					command.ExecuteNonQuery();
				}
			}
			catch (Exception exc) {
				log.ErrorFormat(StringTable.dvA(), exc);
				throw new Exception(StringTable.dva(), exc);
			}
			// Reached only when the command did not throw; the number of deleted rows is not
			// checked, so true is returned even when none matched.
			return true;
		}

		#endregion


		#endregion
	}
}
