/*
 * Loads one mass report for a manager procedure and period end by running a query on a connection
 * the caller supplies, then maps the result columns onto a Report. LoadReport binds the two key
 * parameters and reads each returned row through ReadReport. It then flags the result as too early
 * when the period end falls within recent days. ReadReport matches columns by name, so the column
 * order in the query does not matter.
 */
using System;
using System.Data;
using OBVEVO.Domain.MassReport;
using App.Data4;
using App.Quarters;
using App.Resources;
using AmaCore;

namespace DataSync
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class MassReportReader
	{
		public static Report LoadReport(Guid manProcId, DateTime periodEnd, IDbConnection connection)
		{
			Report result;
			try
			{
				Report report = null;
				// The connection comes from the caller and is neither opened nor closed here; only
				// the command and the reader are disposed.
				using (IDbCommand dbCommand = connection.CreateCommand())
				{
					dbCommand.CommandText = StringTable.aqo();
					DbAdapterHelper.AddParameter(dbCommand, StringTable.aqP(), manProcId, DbType.Guid);
					DbAdapterHelper.AddParameter(dbCommand, StringTable.aqp(), periodEnd, DbType.DateTime);
					using (IDataReader dataReader = dbCommand.ExecuteReader())
					{
						// Each row replaces the previous report, so with several rows the last one
						// wins; with no rows the method returns null.
						while (dataReader.Read())
						{
							report = ReadReport(dataReader);
							// IsTooEarly depends only on periodEnd, not on anything in the row.
							report.IsTooEarly = QuarterCalculator.IsWithinRecentDays(periodEnd);
						}
					}
				}
				result = report;
			}
			catch (Exception)
			{
				// Exceptions are rethrown unchanged with their stack and are not wrapped in
				// DataAccessException.
				throw;
			}
			return result;
		}

		private static Report ReadReport(IDataReader DataReader)
		{
			Report report = new Report();
			string namePart1 = string.Empty;
			string namePart2 = string.Empty;
			string namePart3 = string.Empty;
			// With zero fields lastIndex is -1, so the loop body never runs and an empty Report is
			// returned.
			int lastIndex = checked(DataReader.FieldCount - 1);
			for (int index = 0; index <= lastIndex; index++)
			{
				// Null columns are skipped, so the matching properties keep the value a new Report
				// starts with.
				if (DataReader.IsDBNull(index))
				{
					continue;
				}
				string name = DataReader.GetName(index);
				// Column names are compared with ordinal, case-sensitive equality; a column that
				// matches none of the names is ignored.
				if (name == StringTable.aqQ())
				{
					report.ReportId = DataReader.GetInt32(index);
				}
				else if (name == StringTable.aqq())
				{
					report.ManProcId = DataReader.GetGuid(index);
				}
				else if (name == StringTable.CachedString742())
				{
					report.ProcedureId = DataReader.GetGuid(index);
				}
				else if (name == StringTable.CachedString748())
				{
					report.ManagerId = DataReader.GetGuid(index);
				}
				else if (name == StringTable.aqR())
				{
					report.ProcedureShortName = DataReader.GetString(index);
				}
				else if (name == StringTable.aiL())
				{
					namePart1 = DataReader.GetString(index);
				}
				else if (name == StringTable.ail())
				{
					namePart2 = DataReader.GetString(index);
				}
				else if (name == StringTable.aiM())
				{
					namePart3 = DataReader.GetString(index);
				}
				else if (name == StringTable.aqr())
				{
					report.PeriodStartDate = new DateTime?(DataReader.GetDateTime(index));
				}
				else if (name == StringTable.aqS())
				{
					report.PeriodEndDate = new DateTime?(DataReader.GetDateTime(index));
				}
				else if (name == StringTable.CachedString773())
				{
					string statusText = DataReader.GetString(index);
					// Enum.Parse throws on text that is not a ReportStatus name, and that
					// exception leaves LoadReport unchanged.
					report.Status = (ReportStatus)Enum.Parse(typeof(ReportStatus), statusText);
				}
				else if (name == StringTable.aqs())
				{
					report.StoredDate = new DateTime?(DataReader.GetDateTime(index));
				}
				else if (name == StringTable.aqT())
				{
					report.ReadyDate = new DateTime?(DataReader.GetDateTime(index));
				}
				else if (name == StringTable.aqt())
				{
					report.ApproveDate = new DateTime?(DataReader.GetDateTime(index));
				}
				else if (name == StringTable.aqU())
				{
					report.SentDate = new DateTime?(DataReader.GetDateTime(index));
				}
				else if (name == StringTable.aqu())
				{
					report.FileName = DataReader.GetString(index);
				}
				else if (name == StringTable.aqV())
				{
					report.Author = DataReader.GetString(index);
				}
				else if (name == StringTable.LocalText702())
				{
					report.INN = DataReader.GetString(index);
				}
				else if (name == StringTable.aqv())
				{
					report.AttachmentsJson = DataReader.GetString(index);
				}
				else if (name == StringTable.aqW())
				{
					report.ReportDate = new DateTime?(DataReader.GetDateTime(index));
				}
				else if (name == StringTable.aqw())
				{
					report.IsAddedInBackgroundTask = DataReader.GetBoolean(index);
				}
			}
			// The three name parts are passed in the order part1, part3, part2, which differs from
			// the order they were read in. A part that is missing stays an empty string.
			report.DebtorName = TextUtils.FormatNameInitials(namePart1, namePart3, namePart2);
			return report;
		}
	}
}
