using AmaCore;
using App.Data3;
using App.Data4;
using App.DocumentScanning;
using App.Resources;
using DataSync;
using log4net;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.Resources;
using System.Text;

namespace Dialogs
{
	public class RecordRepository
	{
		private static readonly ILog Log = LogManager.GetLogger(typeof(RecordRepository));

		private static RegisterEntry ReadRegisterEntry(IDataReader reader)
		{
			var entry = new RegisterEntry();
			for (var i = 0; i < reader.FieldCount; i++)
			{
				if (reader.IsDBNull(i))
				{
					continue;
				}
				var column = reader.GetName(i);
				if (column == StringTable.BEB())
				{
					entry.Id = reader.GetGuid(i);
				}
				else if (column == StringTable.bly())
				{
					entry.Date = reader.GetDateTime(i);
				}
				else if (column == StringTable.CachedString747())
				{
					entry.ManprocId = reader.GetGuid(i);
				}
				else if (column == StringTable.Clw())
				{
					entry.Appointment = reader.GetString(i);
				}
				else if (column == StringTable.ClX())
				{
					entry.ItemId = reader.GetGuid(i);
				}
				else if (column == StringTable.vZ())
				{
					entry.DebtorName = reader.GetString(i);
				}
				else if (column == StringTable.Clx())
				{
					entry.ProcedureName = reader.GetString(i);
				}
			}
			return entry;
        }

        private static ProcedureSummary ReadProcedureSummary(IDataReader reader)
        {
            ProcedureSummary summary = new ProcedureSummary();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                string column = reader.GetName(i);
                if (column == StringTable.CachedString747())
                {
                    summary.ProcedureId = reader.GetGuid(i);
                }
                else if (column == StringTable.vZ())
                {
                    summary.DebtorName = reader.GetString(i);
                }
                else if (column == StringTable.Clx())
                {
                    summary.ShortName = reader.GetString(i);
                }
            }
            return summary;
        }

	private static PublicationRecord ReadPublicationRecord(IDataReader reader)
	{
		PublicationRecord record = new PublicationRecord();

		for (int i = 0; i < reader.FieldCount; i++)
		{
			if (reader.IsDBNull(i))
			{
				continue;
			}

			string column = reader.GetName(i);

			if (column == StringTable.CachedString747())
			{
				record.ManprocId = reader.GetGuid(i);
			}
			else if (column == StringTable.vN())
			{
				record.PublicationDate = reader.GetDateTime(i);
			}
			else if (column == StringTable.ClY())
			{
				record.NewspaperNumber = reader.GetString(i);
			}
			else if (column == StringTable.Cly())
			{
				record.PublicationNumber = reader.GetString(i);
			}
			else if (column == StringTable.vZ())
			{
				record.DebtorName = reader.GetString(i);
			}
			else if (column == StringTable.Clx())
			{
				record.ProcedureName = reader.GetString(i);
			}
			else if (column == StringTable.BQG())
			{
				record.ShortName = reader.GetString(i);
			}
			else if (column == StringTable.vm())
			{
				record.DocDate = reader.GetDateTime(i);
			}
			else if (column == StringTable.ClZ())
			{
				record.ResoluteDate = reader.GetDateTime(i);
			}
			else if (column == StringTable.Clz())
			{
				record.NewspaperId = reader.GetGuid(i);
			}
			else if (column == StringTable.CMA())
			{
				record.NewspaperTitle = reader.GetString(i);
			}
			else if (column == StringTable.air())
			{
				record.Sex = reader.GetBoolean(i);
			}
			else if (column == StringTable.LocalText702())
			{
				record.Inn = reader.GetString(i);
			}
		}

		return record;
	}

	private static ProcedureDetail ReadProcedureDetail(IDataReader reader)
	{
			ProcedureDetail detail = new ProcedureDetail();

        string firstName = StringTable.ao();
        string surname = StringTable.ao();
        string patronymic = StringTable.ao();
        DateTime plannedFinish = new DateTime();
        DateTime actualFinish = new DateTime();
        for (int i = 0; i < reader.FieldCount; i++)
        {
            if (reader.IsDBNull(i))
            {
                continue;
            }

            string column = reader.GetName(i);
            if (column == StringTable.CachedString747())
            {
                detail.Id = reader.GetGuid(i);
            }
            else if (column == StringTable.CachedString748())
            {
                detail.ManagerId = reader.GetGuid(i);
            }
            else if (column == StringTable.LocalText705())
            {
                firstName = reader.GetString(i);
            }
            else if (column == StringTable.LocalText704())
            {
                surname = reader.GetString(i);
            }
            else if (column == StringTable.LocalText706())
            {
                patronymic = reader.GetString(i);
            }
            else if (column == StringTable.LocalText702())
            {
                detail.Inn = reader.GetString(i);
            }
            else if (column == StringTable.Ks())
            {
                detail.ProcedureFullname = reader.GetString(i);
            }
            else if (column == StringTable.aqR())
            {
                detail.ProcedureShortname = reader.GetString(i);
            }
            else if (column == StringTable.CMa())
            {
                detail.PublicationNewspaper = reader.GetString(i);
            }
            else if (column == StringTable.CMB())
            {
                detail.PublicationNumber = reader.GetString(i);
            }
            else if (column == StringTable.vN())
            {
                detail.PublicationDate = reader.GetDateTime(i);
            }
            else if (column == StringTable.vm())
            {
                detail.ProcedureDate = reader.GetDateTime(i);
            }
            else if (column == StringTable.vo())
            {
                plannedFinish = reader.GetDateTime(i);
            }
            else if (column == StringTable.aoj())
            {
                actualFinish = reader.GetDateTime(i);
            }

            detail.ManagerName = surname + StringTable.d() + firstName + StringTable.d() + patronymic;
            detail.ProcedureFinish = ((actualFinish != new DateTime()) ? actualFinish : plannedFinish);
        }
        return detail;
    }

		public static List<RegisterEntry> GetProfiles()
		{
			try
			{
				List<RegisterEntry> entries = new List<RegisterEntry>();
					MassiveRegisterCommands commands = null;
				commands = new MassiveRegisterCommands(DbConnectionManager.Connection);

				using (IDbCommand command = commands.get_InsertCommand())
				{
					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							RegisterEntry entry = ReadRegisterEntry(reader);
							if(entry.ProcedureName.Equals(StringTable.LocalText596()) || entry.ProcedureName.Equals(StringTable.LocalText594()) || entry.ProcedureName.Equals(StringTable.CachedString832()))
							{
                                entry.DebtorName = FormatName(entry.DebtorName);
							}
							
							entries.Add(entry);
						}
					}
					return entries;
				}
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.CMb(), ex);
				throw new DataAccessException(StringTable.CMb(), ex);
			}
		}

		public static List<RegisterEntry> SearchProfiles(string number, string name)
		{
		
			try
			{
				List<RegisterEntry> entries = new List<RegisterEntry>();
					MassiveRegisterCommands commands = null;
				commands = new MassiveRegisterCommands(DbConnectionManager.Connection);

				number = EscapeSqlLiteral(number);
				name = EscapeSqlLiteral(name);
				using (IDbCommand command = commands.get_InsertCommand())
				{
					StringBuilder condition = new StringBuilder();
					if (!string.IsNullOrEmpty(number) && !string.IsNullOrEmpty(name))
					{
						condition.Append(StringTable.CMC() + number + StringTable.CMc() + number + StringTable.CMD() + name + StringTable.CMd());
					}
					else if (!string.IsNullOrEmpty(number))
					{
						condition.Append(StringTable.CME() + number + StringTable.CMc() + number + StringTable.CMd());
					}
					else if (!string.IsNullOrEmpty(name))
					{
						condition.Append(StringTable.CMe() + name + StringTable.CMd());
					}

					command.CommandText += condition.ToString();
					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							RegisterEntry entry = ReadRegisterEntry(reader);
							if(entry.ProcedureName.Equals(StringTable.LocalText596()) || entry.ProcedureName.Equals(StringTable.LocalText594()) || entry.ProcedureName.Equals(StringTable.CachedString832()))
							{
                                entry.DebtorName = FormatName(entry.DebtorName);
							}
							
							entries.Add(entry);
						}
					}
					return entries;
				}
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.CMF(), ex);
				throw new DataAccessException(StringTable.CMF(), ex);
			}
		}

		public static List<RegisterEntry> GetProfilePage(int page, int pageSize = 10)
		{
			
			try
			{
				List<RegisterEntry> entries = new List<RegisterEntry>();
					MassiveRegisterCommands commands = null;
				commands = new MassiveRegisterCommands(DbConnectionManager.Connection);
				int offset = page * pageSize;
				using (IDbCommand command = commands.get_InsertCommand())
				{
					StringBuilder condition = new StringBuilder();
					condition.Append(StringTable.CMf());
					condition.Append(string.Format(StringTable.CMG()
						, pageSize, offset));

					command.CommandText += condition.ToString();
					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							RegisterEntry entry = ReadRegisterEntry(reader);
							if(entry.ProcedureName.Equals(StringTable.LocalText596()) || entry.ProcedureName.Equals(StringTable.LocalText594()) || entry.ProcedureName.Equals(StringTable.CachedString832()))
							{
                                entry.DebtorName = FormatName(entry.DebtorName);
							}
							
							entries.Add(entry);
						}
					}
					return entries;
				}
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.CMF(), ex);
				throw new DataAccessException(StringTable.CMF(), ex);
			}
		}

		public static RegisterEntry GetProfileById(Guid id)
		{
			
			try
			{
				RegisterEntry entry = new RegisterEntry();
					MassiveRegisterCommands commands = null;
				commands = new MassiveRegisterCommands(DbConnectionManager.Connection);

				using (IDbCommand command = commands.DeleteCommand())
				{
					DbAdapterHelper.AddParameter(command, StringTable.aeK(), id, DbType.Guid);
					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							entry = ReadRegisterEntry(reader);
						}
					}
					return entry;
				}
			}
			catch (Exception ex)
			{
				Log.Error(string.Format(StringTable.CMg(), id), ex);
				throw new DataAccessException(string.Format(StringTable.CMg(), id), ex);
			}
		}

		public static void InsertProfile(RegisterEntry entry, IDbTransaction transaction = null)
		{
				MassiveRegisterCommands commands = null;
			commands = new MassiveRegisterCommands(DbConnectionManager.Connection);

			try
			{
				if (transaction == null)
				{
					commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				}
				else
				{
					commands.Transaction = transaction;
				}

				commands.DataAdapter.InsertCommand.Transaction = commands.Transaction;

				DbAdapterHelper.AddParameter(commands.DataAdapter.InsertCommand, StringTable.CMH(), entry.Id, DbType.Guid);
				DbAdapterHelper.AddParameter(commands.DataAdapter.InsertCommand, StringTable.yN(), entry.Date, DbType.DateTime);
				DbAdapterHelper.AddParameter(commands.DataAdapter.InsertCommand, StringTable.abD(), string.Empty, DbType.String);
				DbAdapterHelper.AddParameter(commands.DataAdapter.InsertCommand, StringTable.LocalText649(), entry.ManprocId, DbType.Guid);
				DbAdapterHelper.AddParameter(commands.DataAdapter.InsertCommand, StringTable.CMh(), entry.Appointment, DbType.String);
				DbAdapterHelper.AddParameter(commands.DataAdapter.InsertCommand, StringTable.aeK(), entry.ItemId, DbType.Guid);

				commands.DataAdapter.InsertCommand.ExecuteNonQuery();

				if (transaction == null)
				{
					commands.Transaction.Commit();
				}
			}
			catch (Exception ex)
			{
				if (transaction == null)
				{
					commands.Transaction?.Rollback();
				}

				Log.Error(StringTable.CMI(), ex);
				throw new DataAccessException(StringTable.CMI(), ex);
			}
		}

		public static void UpdateProfile(RegisterEntry entry, IDbTransaction transaction = null)
		{
				MassiveRegisterCommands commands = null;
			commands = new MassiveRegisterCommands(DbConnectionManager.Connection);

			try
			{
				if (transaction == null)
				{
					commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				}
				else
				{
					commands.Transaction = transaction;
				}
				commands.DataAdapter.UpdateCommand.Transaction = commands.Transaction;

				DbAdapterHelper.AddParameter(commands.DataAdapter.UpdateCommand, StringTable.CMh(), entry.Appointment, DbType.String);
				DbAdapterHelper.AddParameter(commands.DataAdapter.UpdateCommand, StringTable.LocalText644(), entry.Id, DbType.Guid);
				commands.DataAdapter.UpdateCommand.ExecuteNonQuery();

				if (transaction == null)
				{
					commands.Transaction.Commit();
				}
			}
			catch (Exception ex)
			{
				if (transaction == null)
				{
					commands.Transaction?.Rollback();
				}

				Log.Error(StringTable.CMi(), ex);
				throw new DataAccessException(StringTable.CMi(), ex);
			}
		}

		public static List<RegisterEntry> SearchProfilesPage(int page, string number, string name, int pageSize = 10)
		{
		
			try
			{
				List<RegisterEntry> entries = new List<RegisterEntry>();
					MassiveRegisterCommands commands = null;
				commands = new MassiveRegisterCommands(DbConnectionManager.Connection);
				int offset = page * pageSize;
				number = EscapeSqlLiteral(number);
				name = EscapeSqlLiteral(name);
				using (IDbCommand command = commands.get_InsertCommand())
				{
					StringBuilder condition = new StringBuilder();
					if (!string.IsNullOrEmpty(number) && !string.IsNullOrEmpty(name))
					{
						condition.Append(StringTable.CMJ() + number + StringTable.CMc() + number + StringTable.CMD() + name + StringTable.CMd());
					}
					else if (!string.IsNullOrEmpty(number))
					{
						condition.Append(StringTable.CME() + number + StringTable.CMc() + number + StringTable.CMd());
					}
					else if (!string.IsNullOrEmpty(name))
					{
						condition.Append(StringTable.CMe() + name + StringTable.CMd());
					}
					condition.Append(StringTable.CMf());
					condition.Append(string.Format(StringTable.CMG()
											, pageSize, offset));
					command.CommandText += condition.ToString();
					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							RegisterEntry entry = ReadRegisterEntry(reader);
							if(entry.ProcedureName.Equals(StringTable.LocalText596()) || entry.ProcedureName.Equals(StringTable.LocalText594()) || entry.ProcedureName.Equals(StringTable.CachedString832()))
							{
                                entry.DebtorName = FormatName(entry.DebtorName);
							}
							
							entries.Add(entry);
						}
					}
					return entries;
				}
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.CMF(), ex);
				throw new DataAccessException(StringTable.CMF(), ex);
			}
		}


		public static void DeleteProfile(Guid id, IDbTransaction transaction = null)
		{
				MassiveRegisterCommands commands = null;
			commands = new MassiveRegisterCommands(DbConnectionManager.Connection);

			try
			{
				if (transaction == null)
				{
					commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				}
				else
				{
					commands.Transaction = transaction;
				}

				commands.DataAdapter.DeleteCommand.Transaction = commands.Transaction;

				DbAdapterHelper.AddParameter(commands.DataAdapter.DeleteCommand, StringTable.CMH(), id, DbType.Guid);

				commands.DataAdapter.DeleteCommand.ExecuteNonQuery();

				if (transaction == null)
				{
					commands.Transaction.Commit();
				}
			}
			catch (Exception ex)
			{
				if (transaction == null)
				{
					commands.Transaction?.Rollback();
				}

				Log.Error(StringTable.CMj(), ex);
				throw new DataAccessException(StringTable.CMj(), ex);
			}
		}

		public static PublicationRecord GetAddressById(Guid id)
		{
			
			try
			{
				PublicationRecord record = new PublicationRecord();

				MassiveRegisterCommands commands;
				commands = new MassiveRegisterCommands(DbConnectionManager.Connection);

				using (IDbCommand command = commands.CountCommand())
				{
					DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), id, DbType.Guid);
					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							record = ReadPublicationRecord(reader);
						}
					}
				}
				return record;

			}
			catch (Exception ex)
			{
				Log.Error(string.Format(StringTable.CMK(), id), ex);
				throw new DataAccessException(string.Format(StringTable.CMK(), id), ex);
			}
		}

		public static List<ProcedureSummary> GetAccountLinks()
		{
		
			try
			{
				List<ProcedureSummary> summaries = new List<ProcedureSummary>();
					MassiveRegisterCommands commands = null;
				commands = new MassiveRegisterCommands(DbConnectionManager.Connection);

				using (IDbCommand command = commands.get_UpdateCommand())
				{
					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							ProcedureSummary summary = ReadProcedureSummary(reader);
							if(summary.ShortName.Equals(StringTable.LocalText596()) || summary.ShortName.Equals(StringTable.LocalText594()) || summary.ShortName.Equals(StringTable.CachedString832()))
							{
                                summary.DebtorName = FormatName(summary.DebtorName);
							}
							
							summaries.Add(summary);
						}
					}
					return summaries;
				}
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.CMk(), ex);
				throw new DataAccessException(StringTable.CMk(), ex);
			}
		}

		public static ProcedureSummary GetAccountLinkById(Guid id)
		{
			
			try
			{
				ProcedureSummary summary = new ProcedureSummary();
					MassiveRegisterCommands commands = null;
				commands = new MassiveRegisterCommands(DbConnectionManager.Connection);

				using (IDbCommand command = commands.get_DeleteCommand())
				{
					DbAdapterHelper.AddParameter(command, StringTable.CML(), id, DbType.Guid);
					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							summary = ReadProcedureSummary(reader);
						}
					}
				}
				return summary;
			}
			catch (Exception ex)
			{
				Log.Error(string.Format(StringTable.CMK(), id), ex);
				throw new DataAccessException(string.Format(StringTable.CMK(), id), ex);
			}
		}

		public static List<ProcedureDetail> GetSubscriptions()
		{
			try
			{
				List<ProcedureDetail> details = new List<ProcedureDetail>();
                using (IDbCommand command = new RegisterCommands(DbConnectionManager.Connection).ListCommand)
                {
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ProcedureDetail detail = ReadProcedureDetail(reader);
                            if (detail.ProcedureShortname.Equals(StringTable.LocalText596()) || detail.ProcedureShortname.Equals(StringTable.LocalText594()) || detail.ProcedureShortname.Equals(StringTable.CachedString832()))
                            {
                                detail.ProcedureFullname = FormatName(detail.ProcedureFullname);
                            }

                            detail.ManagerName = FormatName(detail.ManagerName);
                            if (detail.ProcedureFinish <= DateTime.Now)
                            {
                                continue;
                            }

                            details.Add(detail);
                        }
                    }
                }
                return details;
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.CMl(), ex);
				throw new DataAccessException(StringTable.CMl(), ex);
			}
		}

		public static List<ProcedureDetail> GetSubscriptionsFiltered(SearchFilters filters)
		{
			string span = DatabaseHelpers.IsPostgres(DbConnectionManager.Connection) ? StringTable.CMm() : StringTable.CMM();
            char quote = ((!DatabaseHelpers.IsPostgres(DbConnectionManager.Connection)) ? '#' : '\'');
			char separator = ((!DatabaseHelpers.IsPostgres(DbConnectionManager.Connection)) ? '/' : '.');

			try
			{
				List<ProcedureDetail> details = new List<ProcedureDetail>();
				RegisterCommands commands = new RegisterCommands(DbConnectionManager.Connection);
				StringBuilder condition = new StringBuilder();
				string gazette = EscapeSqlLiteral(filters.Gazette);
				if (!filters.IsShowSpecified)
				{
					if (filters.ProcedureDate != default(DateTime))
					{
						string procedureDate = FormatDate(filters.ProcedureDate, separator);
						condition.AppendLine(string.Format(StringTable.CMN(), quote, procedureDate, quote) + string.Format(StringTable.CMn(), quote, procedureDate, quote) + StringTable.CMO());
					}
					else
					{
						condition.AppendLine(StringTable.CMo());
					}
				}
				else
				{
					if (!string.IsNullOrEmpty(gazette) && filters.PublicationDate != default(DateTime) && filters.ProcedureDate != default(DateTime))
					{
						string procedureDate = FormatDate(filters.ProcedureDate, separator);
						string publicationDate = FormatDate(filters.PublicationDate, separator);
						condition.AppendLine(string.Format(StringTable.CMN(), quote, procedureDate, quote) + string.Format(StringTable.CMP(), quote, procedureDate, quote, quote, publicationDate, quote, span, gazette));
					}
					else if (!string.IsNullOrEmpty(gazette) && filters.PublicationDate != default(DateTime))
					{
						string publicationDate = FormatDate(filters.PublicationDate, separator);
						condition.AppendLine(string.Format(StringTable.CMp(), quote, publicationDate, quote, span, gazette));
					}
					else if (!string.IsNullOrEmpty(gazette) && filters.ProcedureDate != default(DateTime))
					{
						string procedureDate = FormatDate(filters.ProcedureDate, separator);
						condition.AppendLine(string.Format(StringTable.CMQ(), quote, procedureDate, quote, quote, procedureDate, quote) + StringTable.CMq() + span + StringTable.CMR() + gazette + StringTable.CMr());
					}
					else if (filters.ProcedureDate != default(DateTime) && filters.PublicationDate != default(DateTime))
					{
						string procedureDate = FormatDate(filters.ProcedureDate, separator);
						string publicationDate = FormatDate(filters.PublicationDate, separator);
						condition.AppendLine(string.Format(StringTable.CMN(), quote, procedureDate, quote) + string.Format(StringTable.CMS(), quote, procedureDate, quote, quote, publicationDate, quote));
					}
					else if (filters.ProcedureDate != default(DateTime))
					{
						string procedureDate = FormatDate(filters.ProcedureDate, separator);
						condition.AppendLine(string.Format(StringTable.CMs(), quote, procedureDate, quote, quote, procedureDate, quote));
					}
					else if (filters.PublicationDate != default(DateTime))
					{
						string publicationDate = FormatDate(filters.PublicationDate, separator);
						condition.AppendLine(string.Format(StringTable.CMT(), quote, publicationDate, quote));
					}
					else if (!string.IsNullOrWhiteSpace(gazette))
					{
						condition.AppendLine(StringTable.CMt() + span + StringTable.CMR() + gazette + StringTable.CMd());
					}
				}
				if (condition.Length > 0)
				{
					condition.Append(StringTable.CMU());
				}
				else
				{
					condition.Append(StringTable.CMu());
				}
				using (IDbCommand command = commands.SecondaryCommand)
				{
					command.CommandText += condition.ToString();
					command.CommandText += BuildOrderBy(filters.PublicationSortMode, filters.ProcedureSortMode);
					using (IDataReader reader = command.ExecuteReader())
					{
						while (reader.Read())
						{
							ProcedureDetail detail = ReadProcedureDetail(reader);
							if (detail.ProcedureShortname.Equals(StringTable.LocalText596()) || detail.ProcedureShortname.Equals(StringTable.LocalText594()) || detail.ProcedureShortname.Equals(StringTable.CachedString832()))
							{
								detail.ProcedureFullname = FormatName(detail.ProcedureFullname);
							}

							detail.ManagerName = FormatName(detail.ManagerName);
							if (detail.ProcedureFinish <= DateTime.Now)
							{
								continue;
							}

							details.Add(detail);
						}
					}
					return details;
				}
			}
			catch (Exception ex)
			{
				Log.Error(StringTable.CMV(), ex);
				throw new DataAccessException(StringTable.CMV(), ex);
			}
		}

		private static string EscapeSqlLiteral(string value)
		{
			return value?.Replace("'", "''");
		}

		private static string FormatName(string fullName)
		{
            string[] parts = fullName.Split(' ');
            if (parts.Length < 2)
            {
                return fullName;
            }
            string middleName = string.Empty;
            if (parts.Length > 2)
            {
                middleName = parts[2];
            }
            return TextUtils.FormatNameInitials(parts[1], middleName, parts[0]);
		}

		private static string FormatDate(DateTime date, char separator)
		{
			if (!DatabaseHelpers.IsPostgres(DbConnectionManager.Connection))
			{
				return string.Format(StringTable.CMv(), date.Month, separator, date.Day, separator, date.Year);
			}
			return string.Format(StringTable.CMv(), date.Day, separator, date.Month, separator, date.Year);
		}

		private static string BuildOrderBy(ViewMode publicationSort, ViewMode procedureSort)
		{
				StringBuilder orderBy = new StringBuilder();
				Dictionary<ViewMode, string> columns = new Dictionary<ViewMode, string>
			{
                { ViewMode.Compact, StringTable.aqL() },
                { ViewMode.Detailed, StringTable.aql() }
			};
			if (procedureSort == ViewMode.Default || publicationSort == ViewMode.Default)
			{
				if (publicationSort != ViewMode.Default)
				{
					orderBy.AppendLine(StringTable.CMW() + columns[publicationSort]);
				}
				else if (procedureSort != ViewMode.Default)
				{
					orderBy.AppendLine(StringTable.CMw() + columns[procedureSort]);
				}
			}
			else if (publicationSort != ViewMode.Default && procedureSort != ViewMode.Default)
			{
				orderBy.AppendLine(StringTable.CMW() + columns[publicationSort] + StringTable.CMX() + columns[procedureSort]);
			}
			return orderBy.ToString();
		}
	}

	[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
	[DebuggerNonUserCode]
	internal class ResourceStrings
	{
		private static ResourceManager resourceManager;

		private static CultureInfo culture;

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static ResourceManager ResourceManager
		{
			get
			{
				if (resourceManager == null)
				{
					resourceManager = new ResourceManager("T.W", typeof(ResourceStrings).Assembly);
				}
				return resourceManager;
			}
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static CultureInfo Culture
		{
			get
			{
				return culture;
			}
			set
			{
				culture = value;
			}
		}

		internal ResourceStrings()
		{
		}
	}
}
