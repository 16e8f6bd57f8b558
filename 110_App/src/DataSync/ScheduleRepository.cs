/*
 * Loads schedule rows into ScheduleDataSet through ActionStatusAdapter over the shared
 * DbConnectionManager.Connection, and turns a schedule rule and a procedure row into display text.
 * Each loader picks one of the adapter's prepared commands, binds Guid keys, and wraps failures in
 * DataAccessException. FormatDeadlineWithName chooses between a stored date and the date
 * FormatDeadline computes, and fills the responsible name through FormatName and
 * FormatCountedName. FormatDeadline reads a date from the column the rule names, may replace it
 * with other procedure dates, and then shifts it by months and days, using the shared Calendar for
 * one kind of day shift.
 */
using System;
using App.Core2;
using App.Data;
using App.Data4;
using App.Quarters;
using App.Resources;
using AmaCore;
using AppointmentSync;
using CreditorRegistry;
using Reporting2;

namespace DataSync
{

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public class ScheduleRepository
{
		private static log4net.ILog Log = LogFactory.A();
		/// <summary>
		/// Created once, when the class is first used, from the configured active folder.
		/// FormatDeadline shares it for its calendar-based day shifts.
		/// </summary>
		private static PeriodCalendar Calendar = new PeriodCalendar(AppConfig.k().ActiveFolder());
		public static ScheduleDataSet LoadAll()
		{
			try
			{
				ActionStatusAdapter adapter = new ActionStatusAdapter(ref DbConnectionManager.Connection);
				ScheduleDataSet schedule = new ScheduleDataSet();
				// Binds no parameter, so the result holds every row that SecondaryCommand returns.
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				adapter.DataAdapter.Fill(schedule);
				return schedule;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apO(), ex);
			}
		}

		public static ScheduleDataSet LoadByOwner(Guid ownerId)
		{
			try
			{
				ActionStatusAdapter adapter = new ActionStatusAdapter(ref DbConnectionManager.Connection);
				ScheduleDataSet schedule = new ScheduleDataSet();
				adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(ownerId));
				adapter.DataAdapter.Fill(schedule);
				return schedule;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.acN(), ex);
			}
		}

		public static ScheduleDataSet LoadByKeys(Guid ownerId, Guid firstKeyId, Guid secondKeyId)
		{
			// Logs a warning naming this class on every call, before the query runs.
			Log.WarnFormat(StringTable.ue(), typeof(ScheduleRepository).Name);
			try
			{
				ActionStatusAdapter adapter = new ActionStatusAdapter(ref DbConnectionManager.Connection);
				ScheduleDataSet schedule = new ScheduleDataSet();
				adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(ownerId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VX(), RecordHelper.ToDbValue(firstKeyId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.vf(), RecordHelper.ToDbValue(secondKeyId));
				adapter.DataAdapter.Fill(schedule);
				return schedule;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apo(), ex);
			}
		}

		public static ScheduleDataSet LoadByKeys(Guid ownerId, Guid firstKeyId, Guid secondKeyId, Guid thirdKeyId)
		{
			try
			{
				ActionStatusAdapter adapter = new ActionStatusAdapter(ref DbConnectionManager.Connection);
				ScheduleDataSet schedule = new ScheduleDataSet();
				// Runs the adapter's InsertCommand as the select, binding the three keys of the
				// other overload plus a fourth under VW().
				adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(ownerId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VX(), RecordHelper.ToDbValue(firstKeyId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.vf(), RecordHelper.ToDbValue(secondKeyId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VW(), RecordHelper.ToDbValue(thirdKeyId));
				adapter.DataAdapter.Fill(schedule);
				return schedule;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apo(), ex);
			}
		}

		public static global::System.String FormatDeadline(ScheduleDataSet.ScheduleRule rule, ManagerProcedureDataSet.ManagerProcedureRow procedure)
		{
			global::System.String result = global::System.String.Empty;
			// The result stays empty when rule.ao() is true or rule.N is empty. rule.N must name a
			// column of the procedure row, because the DataRow indexer throws for an unknown name.
			if (!rule.ao() && !global::System.String.IsNullOrEmpty(rule.N))
			{
				global::System.Boolean hasValue = !global::Microsoft.VisualBasic.Information.IsDBNull(procedure[rule.N]);
				// A DBNull column gives DateTime.MinValue. Any other value is parsed from its
				// string form by Visual Basic's ToDate, which throws if the text is not a date.
				global::System.DateTime date = hasValue ? global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(procedure[rule.N].ToString()) : global::System.DateTime.MinValue;

				// A null column still goes on when rule.N is the vM() column, because the branch
				// below can take a date from DateValue13 or DateValue1 instead.
				if (hasValue || global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(rule.N, StringTable.vM(), false) == 0)
				{
					// Each override here applies only when its replacement date is later than
					// CommonHelpers.BaseDate(). Otherwise the date read from the column is kept.
					if (global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(rule.N, StringTable.vm(), false) == 0 && !procedure.Bj() && global::System.DateTime.Compare(procedure.DateValue1, CommonHelpers.BaseDate()) > 0)
					{
						date = procedure.DateValue1;
					}

					if (global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(rule.N, StringTable.vM(), false) == 0)
					{
						// For the vM() column, DateValue13 takes precedence over DateValue1. If
						// neither is later than BaseDate and the column was null, date stays at
						// MinValue and the year check below leaves the result empty.
						if (!procedure.IsColumn36Null() && global::System.DateTime.Compare(procedure.DateValue13, CommonHelpers.BaseDate()) > 0)
						{
							date = procedure.DateValue13;
						}
						else if (global::System.DateTime.Compare(procedure.DateValue1, CommonHelpers.BaseDate()) > 0)
						{
							date = procedure.DateValue1;
						}
					}

					if (global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(rule.N, StringTable.vn(), false) == 0 && !procedure.IsColumn37Null() && global::System.DateTime.Compare(procedure.DateValue14, CommonHelpers.BaseDate()) > 0)
					{
						date = procedure.DateValue14;
					}

					// A year of 1950 or earlier, which includes MinValue, leaves the result empty.
					if (date.Year > 1950)
					{
						global::System.Int32 direction = 1;
						// direction becomes -1 only when rule.ap() is false and rule.n equals
						// vs(). It negates both the month offset and the day offset.
						if (!rule.ap() && global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(rule.n, StringTable.vs(), false) == 0)
						{
							direction = -1;
						}
						// Months are added only when rule.m is positive. For example, with m = 2,
						// M = 10, direction -1 and O false, the date moves back two months, then
						// AddDays(-10) moves it back ten more days.
						if (rule.m > 0)
						{
							date = date.AddMonths(checked(rule.m * direction));
						}

						if (rule.O)
						{
							global::System.DateTime shifted;
							// The checked multiplications throw OverflowException instead of
							// wrapping around.
							if (direction < 0)
							{
								shifted = Calendar.SubtractDays(date, checked(rule.M * direction));
							}
							else
							{
								shifted = Calendar.AddDays2(date, rule.M);
							}
							// If the Calendar shift returns DateTime.MinValue, the result stays
							// empty.
							if (global::System.DateTime.Compare(shifted, global::System.DateTime.MinValue) != 0)
							{
								result = shifted.ToString(StringTable.LQ());
							}
						}
						else
						{
							result = date.AddDays((global::System.Double)checked(rule.M * direction)).ToString(StringTable.LQ());
						}
					}
				}
			}
			return result;
		}

		public static global::System.String FormatDeadlineWithName(ScheduleDataSet.ScheduleRule rule, ManagerProcedureDataSet.ManagerProcedureRow procedure, ref global::System.String responsible)
		{
			global::System.String result = global::System.String.Empty;
			// Looks up rule.b on every call. responsible is set only when a row is found;
			// otherwise it keeps the value the caller passed in.
			NameTable names = ProcessRepository.GetById(rule.b).A;

			if (names.Rows.Count > 0)
			{
				responsible = FormatName(names[0]);
			}

			// Only g == 1 with k false computes the date through FormatDeadline. Every other case
			// shows the stored rule.j, formatted with LQ(), and gives an empty result when ah() is
			// true.
			if (rule.g == 1)
			{
				if (rule.k)
				{
					if (!rule.ah())
					{
						result = rule.j.ToString(StringTable.LQ());
					}
				}
				else
				{
					result = FormatDeadline(rule, procedure);
				}
			}
			else if (rule.g == 2)
			{
				if (!rule.ah())
				{
					result = rule.j.ToString(StringTable.LQ());
				}
			}
			else if (!rule.ah())
			{
				result = rule.j.ToString(StringTable.LQ());
			}
			return result;
		}

		public static global::System.String FormatName(CountedNameRow row)
		{
			global::System.String result;
			// When D is 1, a non-empty F is used if r() is false; otherwise the result is empty if
			// v() is true, and is built by FormatCountedName if not. When D is 2, F is returned as
			// stored. Any other D gives an empty string.
			if (row.D == 1)
			{
				if (!row.r() && !global::System.String.IsNullOrEmpty(row.F))
				{
					result = row.F;
				}
				else if (row.v())
				{
					result = global::System.String.Empty;
				}
				else
				{
					result = FormatCountedName(row);
				}
			}
			else if (row.D == 2)
			{
				result = row.F;
			}
			else
			{
				result = global::System.String.Empty;
			}
			return result;
		}

		private static global::System.String FormatCountedName(CountedNameRow row)
		{
			global::System.String text = global::System.String.Empty;
			if (row.G > 0)
			{
				text = row.G.ToString() + global::Microsoft.VisualBasic.Interaction.IIf(row.I, StringTable.apP(), string.Empty).ToString();
				global::System.Int32 remainder = row.G % 100;

				if (remainder > 10 && remainder < 20)
				{
					text += StringTable.app();
				}
				else
				{
					switch (row.G % 10)
					{
					case 1:
						text += global::Microsoft.VisualBasic.Interaction.IIf(global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(row.h, StringTable.vs(), false) == 0, StringTable.apQ(), StringTable.apq());
						break;
					case 2:
					case 3:
					case 4:
						text += global::Microsoft.VisualBasic.Interaction.IIf(global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(row.h, StringTable.vs(), false) == 0, StringTable.apq(), StringTable.app());
						break;
					default:
						text += StringTable.app();
						break;
					}
				}
			}
			global::System.String text2 = global::System.String.Empty;
			global::System.Int32 remainder2;
			// g follows a similar split, but the branch also depends on text. When h equals vs()
			// and text is empty, the last-digit forms apr(), apS() and apR() are used. Otherwise g
			// is given a prefix, ao() when text is empty and aps() when it is not, and it takes
			// apS() only when its last digit is 1.
			if (row.g > 0)
			{
				if ((remainder2 = row.g % 100) > 10 && remainder2 < 20)
				{
					text2 = row.g.ToString() + StringTable.apR();
				}
				else if (global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(row.h, StringTable.vs(), false) == 0 && global::System.String.IsNullOrEmpty(text))
				{
					switch (row.g % 10)
					{
					case 1:
						text2 = row.g.ToString() + StringTable.apr();
						break;
					case 2:
					case 3:
					case 4:
						text2 = row.g.ToString() + StringTable.apS();
						break;
					default:
						text2 = row.g.ToString() + StringTable.apR();
						break;
					}
				}
				else
				{
					global::System.String prefix = global::Microsoft.VisualBasic.Interaction.IIf(String.IsNullOrEmpty(text), StringTable.ao(), StringTable.aps()).ToString();
					text2 = prefix + row.g.ToString() + global::Microsoft.VisualBasic.Interaction.IIf(row.g % 10 == 1, StringTable.apS(), StringTable.apR()).ToString();
				}
			}
			// title is the description of the RecordHelper.DateField entry named by row.H. The two
			// later branches lowercase its first letter and decline it to the genitive, so title
			// must not be empty there, or Substring throws.
			global::System.String title = EnumTitles.GetDescriptionByName(row.H, typeof(RecordHelper.DateField));
			global::System.String result;
			// When w() is true or h is empty, only title and BJ() are returned, and the number
			// texts built above are dropped.
			if (row.w() || global::System.String.IsNullOrEmpty(row.h))
			{
				result = title + StringTable.BJ();
			}
			else if (EnumTitles.FindValueByName(typeof(RecordHelper.DateField), row.H) == 7)
			{
				result = string.Format(StringTable.apT(), text, TextUtils.DeclinePhrase(title.Substring(0, 1).ToLower() + title.Substring(1), global::OBVEVO.Domain.Declension.Padezh.Genitive));
			}
			else
			{
				// The connector is Vi() when h equals apt() or apU(), and apu() otherwise.
				global::System.String suffix = global::Microsoft.VisualBasic.Interaction.IIf(global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(row.h, StringTable.apt(), false) == 0 || global::Microsoft.VisualBasic.CompilerServices.Operators.CompareString(row.h, StringTable.apU(), false) == 0, StringTable.Vi(), StringTable.apu()).ToString();
				result = row.h + StringTable.d() + text + text2 + suffix + TextUtils.DeclinePhrase(title.Substring(0, 1).ToLower() + title.Substring(1), global::OBVEVO.Domain.Declension.Padezh.Genitive) + StringTable.BJ();
			}
			return result;
		}

		public static ScheduleDataSet LoadByKey(Guid keyId)
		{
			try
			{
				ActionStatusAdapter adapter = new ActionStatusAdapter(ref DbConnectionManager.Connection);
				ScheduleDataSet schedule = new ScheduleDataSet();
				// Runs the adapter's UpdateCommand as the select, binding keyId under the
				// CachedString754 name instead of the CachedString746 name that the owner loaders
				// use.
				adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString754(), RecordHelper.ToDbValue(keyId));
				adapter.DataAdapter.Fill(schedule);
				return schedule;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.aew(), ex);
			}
		}
	}
}
