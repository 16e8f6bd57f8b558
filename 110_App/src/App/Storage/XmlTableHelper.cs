using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;
using AmaCore;
using App.Appointments;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;
using OBVEVO.Domain.Declension;

namespace App.Storage
{
	/// <summary>
	/// Static helpers that write DataRow columns as child XML elements and read them back into
	/// rows, plus version comparisons, flag-set builders and a cached list of table names.
	/// </summary>
	[ComVisible(true)]
	public class XmlTableHelper
	{
		/// <summary>
		/// Built on the first read and then reused, so every later call returns the same 23-entry
		/// list in the same order.
		/// </summary>
		public static IEnumerable<string> TableNames
		{
			get
			{
				if (XmlTableHelper.tableNames == null)
				{
					XmlTableHelper.InitializeTableNames();
				}
				return XmlTableHelper.tableNames;
			}
		}

		private static void InitializeTableNames()
		{
			XmlTableHelper.tableNames = new List<string>
			{
				StringTable.BBx(),
				StringTable.BBY(),
				StringTable.BBy(),
				StringTable.BBZ(),
				StringTable.BBz(),
				StringTable.BbA(),
				StringTable.Bba(),
				StringTable.BbB(),
				StringTable.Bbb(),
				StringTable.BbC(),
				StringTable.Bbc(),
				StringTable.BbD(),
				StringTable.Bbd(),
				StringTable.BbE(),
				StringTable.Bbe(),
				StringTable.BbF(),
				StringTable.Bbf(),
				StringTable.BbG(),
				StringTable.Bbg(),
				StringTable.BbH(),
				StringTable.Bbh(),
				StringTable.BbI(),
				StringTable.Bbi()
			};
		}

		/// <summary>
		/// The string is parsed through AppVersion, and the comparison is then done by the
		/// Version-based overload.
		/// </summary>
		public static bool IsVersionAtMost(Version version, string other)
		{
			return XmlTableHelper.IsVersionAtMost(version, new AppVersion(other).GetVersion());
		}

		public static bool IsVersionAtLeast(string version, string other)
		{
			return XmlTableHelper.IsVersionAtLeast(new AppVersion(version), new AppVersion(other));
		}

		/// <summary>
		/// System.Version compares component by component, and an unset component counts as lower
		/// than zero, so 2.1 is at most 2.1.0, but 2.1.0 is not at most 2.1.
		/// </summary>
		public static bool IsVersionAtMost(Version version, Version other)
		{
			return version <= other;
		}

		public static bool IsVersionAtLeast(AppVersion version, AppVersion other)
		{
			return version.GetVersion() >= other.GetVersion();
		}

		public static bool IsVersionEqual(string version, string other)
		{
			return XmlTableHelper.IsVersionEqual(new AppVersion(version), new AppVersion(other));
		}

		public static bool IsVersionEqual(AppVersion version, AppVersion other)
		{
			// Version overloads == to compare values, so two separately parsed "1.2.3" strings are
			// equal here.
			return version.GetVersion() == other.GetVersion();
		}

		public static ReportFlags CreateFlagSet(bool enabled, bool visible, bool locked, bool required, bool archived, bool exported, bool printable)
		{
			return new ReportFlags
			{
				Enabled = enabled,
				Visible = visible,
				Locked = locked,
				Required = required,
				Archived = archived,
				Exported = exported,
				Printable = printable
			};
		}

		public static FlagSet CreateExtendedFlagSet(bool flagOne, bool flagTwo, bool flagThree, bool flagFour, bool flagFive, bool flagSix, bool flagSeven, bool flagEight)
		{
			return new FlagSet
			{
				FlagOne = flagOne,
				FlagTwo = flagTwo,
				FlagThree = flagThree,
				FlagFour = flagFour,
				FlagFive = flagFive,
				FlagSix = flagSix,
				FlagSeven = flagSeven,
				FlagEight = flagEight
			};
		}

		/// <summary>
		/// Writes one child element per column, named after the column and holding the value's
		/// ToString form; values whose string form is empty are omitted, so reading the row back
		/// leaves those columns untouched.
		/// </summary>
		public static void WriteRowElements(XmlWriter writer, DataColumnCollection columns, DataRow row)
		{
			// Hand-expanded foreach: the enumerator is disposed in finally even if a write throws
			// midway.
			IEnumerator enumerator = default(IEnumerator);
			try
			{
				enumerator = columns.GetEnumerator();
				while (enumerator.MoveNext())
				{
					DataColumn dataColumn = (DataColumn)enumerator.Current;
					if (dataColumn == null)
					{
						continue;
					}
					string text = dataColumn.ColumnName;
					// DBNull.Value.ToString() returns an empty string, so null fields are skipped
					// along with empty strings.
					if (string.IsNullOrEmpty(row[text].ToString()))
					{
						continue;
					}
					if (dataColumn.DataType == typeof(string))
					{
						string input = row[text].ToString();
						if (!XmlTableHelper.CanWriteXmlText(input, writer.Settings))
						{
							input = XmlTableHelper.StripControlChars(input);
						}
						writer.WriteElementString(text, input);
					}
					else
					{
						// Non-string values use their default ToString, which for dates and
						// numbers follows the current culture; SetColumnValue parses them back the
						// same way.
						writer.WriteElementString(text, row[text].ToString());
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable)
				{
					(enumerator as IDisposable).Dispose();
				}
			}
		}

		/// <summary>
		/// Wraps one row's column elements in an element of the given name and flushes after each
		/// row, so buffered output reaches the underlying stream row by row.
		/// </summary>
		public static void WriteNamedRow(XmlWriter writer, DataColumnCollection columns, DataRow row, string elementName)
		{
			writer.WriteStartElement(elementName);
			XmlTableHelper.WriteRowElements(writer, columns, row);
			writer.WriteEndElement();
			writer.Flush();
		}

		public static void WriteTableRows(XmlWriter writer, DataTable table)
		{
			IEnumerator enumerator = default(IEnumerator);
			try
			{
				enumerator = table.Rows.GetEnumerator();
				while (enumerator.MoveNext())
				{
					DataRow row = (DataRow)enumerator.Current;
					// Each row element takes the table's name, so a table named Items becomes a
					// sequence of Items elements, one per row.
					XmlTableHelper.WriteNamedRow(writer, table.Columns, row, table.TableName);
				}
			}
			finally
			{
				if (enumerator is IDisposable)
				{
					(enumerator as IDisposable).Dispose();
				}
			}
		}

		/// <summary>
		/// DateTime, double and decimal go through the Visual Basic conversion functions; every
		/// other column type receives the raw text and leaves any conversion to the DataRow, which
		/// throws if the text does not fit.
		/// </summary>
		private static void SetColumnValue(XmlReader reader, DataColumn column, DataRow row)
		{
			Type dataType = column.DataType;
			if (dataType == typeof(DateTime))
			{
				row[column.ColumnName] = Conversions.ToDate(reader.Value);
			}
			else
			{
				if (dataType == typeof(double))
				{
					row[column.ColumnName] = Conversions.ToDouble(reader.Value);
					return;
				}
				if (dataType == typeof(decimal))
				{
					row[column.ColumnName] = Conversions.ToDecimal(reader.Value);
				}
				else
				{
					row[column.ColumnName] = reader.Value;
				}
			}
		}

		/// <summary>
		/// Wraps SetColumnValue so that a failed conversion returns false instead of throwing; the
		/// error is logged only when the configuration flag is set.
		/// </summary>
		private static bool TrySetColumnValue(XmlReader reader, DataColumn column, DataRow row)
		{
			bool flag2;
			try
			{
				XmlTableHelper.SetColumnValue(reader, column, row);
				flag2 = true;
			}
			catch (Exception ex)
			{
				// SetProjectError and ClearProjectError keep the Visual Basic Err state consistent
				// around the swallowed exception.
				ProjectData.SetProjectError(ex);
				if (AppConfig.k().UseSignerHighlight)
				{
					XmlTableHelper.log.Error(StringTable.BbJ(), ex);
				}
				flag2 = false;
				ProjectData.ClearProjectError();
			}
			return flag2;
		}

		internal static string StripControlChars(string value)
		{
			StringBuilder stringBuilder = new StringBuilder();
			string text = value;
			int i = 0;
			while (i < text.Length)
			{
				char c = text[i];
				if (!char.IsControl(c) || (char.IsWhiteSpace(c) && XmlConvert.IsXmlChar(c)))
				{
					stringBuilder.Append(c);
				}
				i++;
			}
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Trial-writes the value into a throwaway StringBuilder with the same settings; any
		/// exception means the text cannot be written as is.
		/// </summary>
		internal static bool CanWriteXmlText(string value, XmlWriterSettings settings)
		{
			bool flag2;
			try
			{
				XmlWriter.Create(new StringBuilder(), settings).WriteElementString(StringTable.Bbj(), value);
				flag2 = true;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				flag2 = false;
				ProjectData.ClearProjectError();
			}
			return flag2;
		}

		/// <summary>
		/// Reads the file as a fragment, so leading content or several top-level nodes are
		/// accepted, and returns the namespace of the first start element with the given name, or
		/// an empty string if there is none.
		/// </summary>
		public static string GetRootNamespace(string path)
		{
			string namespaceURI = string.Empty;
			using (XmlReader xmlReader = XmlReader.Create(path, new XmlReaderSettings
			{
				ConformanceLevel = ConformanceLevel.Fragment
			}))
			{
				while (xmlReader.Read())
				{
					if (xmlReader.IsStartElement(StringTable.BbK()))
					{
						namespaceURI = xmlReader.NamespaceURI;
						break;
					}
				}
			}
			return namespaceURI;
		}

		/// <summary>
		/// Same scan as GetRootNamespace, reporting only whether such an element exists; a missing
		/// file throws from XmlReader.Create.
		/// </summary>
		public static bool HasRootElement(string path)
		{
			bool result = false;
			using (XmlReader xmlReader = XmlReader.Create(path, new XmlReaderSettings
			{
				ConformanceLevel = ConformanceLevel.Fragment
			}))
			{
				while (xmlReader.Read())
				{
					if (xmlReader.IsStartElement(StringTable.BbK()))
					{
						result = true;
						break;
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Expects the reader on a row element; each loop Read moves to the next child, and
		/// IsStartElement skips whitespace, so the loop ends at the row's closing tag.
		/// </summary>
		public static void ReadRowColumns(XmlReader reader, DataColumnCollection columns, DataRow row)
		{
			List<DataColumn> list = columns.Cast<DataColumn>().ToList<DataColumn>();
			while (reader.Read() && reader.IsStartElement())
			{
				// Empty elements such as <Name/> are passed over and leave the column unchanged.
				if (!reader.IsEmptyElement)
				{
					// Names match case-sensitively, and each matched column is removed from the
					// list, so if Name appears twice, only the first value is stored and the
					// second is skipped as unknown.
					DataColumn dataColumn = list.FirstOrDefault((DataColumn column) => Operators.CompareString(column.ColumnName, reader.Name, false) == 0);
					if (dataColumn != null)
					{
						if (reader.Read() && reader.HasValue)
						{
							XmlTableHelper.SetColumnValue(reader, dataColumn, row);
						}
						list.Remove(dataColumn);
					}
					// Skip moves past the rest of a matched column element; an unknown element is
					// read through to its end tag, so the next Read lands on the following sibling.
					if (dataColumn != null)
					{
						reader.Skip();
					}
					else
					{
						reader.ReadSubtree().Close();
					}
				}
			}
		}

		/// <summary>
		/// Same child-element loop as ReadRowColumns, but for three columns of dataSet.A a value
		/// that SetColumnValue rejects is parsed as a boolean and stored as a VoteResult2 value
		/// instead.
		/// </summary>
		public static void ReadEntityFields(XmlReader reader, ManagerProcedureDataSet dataSet, ManagerProcedureDataSet.ManagerProcedureRow row)
		{
			// Looked up once before the loop and compared against row.a when a boolean is mapped
			// for columns H and aJ.
			Guid guid = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.F);
			List<DataColumn> list = dataSet.A.Columns.Cast<DataColumn>().ToList<DataColumn>();
			while (reader.Read() && reader.IsStartElement())
			{
				if (!reader.IsEmptyElement)
				{
					DataColumn dataColumn = list.FirstOrDefault((DataColumn column) => Operators.CompareString(column.ColumnName, reader.Name, false) == 0);
					if (dataColumn != null)
					{
						string columnName = dataColumn.ColumnName;
						if (Operators.CompareString(columnName, dataSet.A.g.ColumnName, false) == 0)
						{
							// For column g, text that fails direct assignment but reads as true is
							// stored as (VoteResult2)1 and false as (VoteResult2)0; text that is
							// not a boolean either makes ToBoolean throw out of this method.
							if (reader.Read() && reader.HasValue && !XmlTableHelper.TrySetColumnValue(reader, dataColumn, row))
							{
								bool flag = Conversions.ToBoolean(reader.Value);
								row[dataColumn.ColumnName] = (RecordHelper.VoteResult2)(flag ? 1 : 0);
							}
						}
						else if (Operators.CompareString(columnName, dataSet.A.H.ColumnName, false) == 0 || Operators.CompareString(columnName, dataSet.A.aJ.ColumnName, false) == 0)
						{
							if (reader.Read() && reader.HasValue && !XmlTableHelper.TrySetColumnValue(reader, dataColumn, row))
							{
								if (Conversions.ToBoolean(reader.Value))
								{
									// True becomes (VoteResult2)0 when row.a equals the looked-up
									// guid and (VoteResult2)(-1) otherwise; false always becomes
									// VoteResult2.B.
									row[dataColumn.ColumnName] = (RecordHelper.VoteResult2)((row.a == guid) ? 0 : -1);
								}
								else
								{
									row[dataColumn.ColumnName] = RecordHelper.VoteResult2.B;
								}
							}
						}
						else if (reader.Read() && reader.HasValue)
						{
							XmlTableHelper.SetColumnValue(reader, dataColumn, row);
						}
						list.Remove(dataColumn);
					}
					if (dataColumn != null)
					{
						reader.Skip();
					}
					else
					{
						reader.ReadSubtree().Close();
					}
				}
			}
		}

		/// <summary>
		/// Acts only when the reader is on a start element with the expected name; otherwise it
		/// returns null and leaves id unchanged.
		/// </summary>
		public static DeclensionFIOInfo ReadDeclensionFio(XmlReader reader, ref Guid id)
		{
			DeclensionFIOInfo result = null;
			if (reader.IsStartElement() && Operators.CompareString(reader.Name, StringTable.Bbk(), false) == 0)
			{
				while (reader.Read() && reader.IsStartElement())
				{
					if (!reader.IsEmptyElement)
					{
						if (Operators.CompareString(reader.Name, StringTable.BbL(), false) == 0 && reader.Read() && reader.HasValue)
						{
							// TryParse sets id to Guid.Empty when the text is not a GUID.
							Guid.TryParse(reader.Value, out id);
						}
						if (Operators.CompareString(reader.Name, StringTable.aim(), false) == 0 && reader.Read() && reader.HasValue)
						{
							// The element text is JSON; if this child is absent, the result stays
							// null even when id was found.
							result = JsonConvert.DeserializeObject<DeclensionFIOInfo>(reader.Value);
						}
						// Skip moves past the rest of the current child so the next Read reaches
						// its sibling.
						reader.Skip();
					}
				}
			}
			return result;
		}

		public const string AmaVersionName = "AMAVersion";

		public const string CreditorCurRegistryName = "CreditorCurRegistry";

		public const string NameDeclensionName = "NameDeclension";

		public const string ManagerProcedureTeamsName = "ManagerProcedureTeams";

		public const string WorkersName = "Workers";

		public const string DebtorAccountsName = "DebtorAccounts";

		public const string ContactsName = "Contacts";

		public const string CommitmentsName = "Commitments";

		public const string SuggestionsName = "Suggestions";

		public const string AccountCategoriesName = "AccountCategories";

		public const string ItemClaimLinkName = "ItemClaimLink";

		public const string EfrsbDemandsName = "EfrsbDemands";

		public const string BankruptcyEstateName = "BankruptcyEstate";

		public const string ItemGroupsName = "ItemGroups";

		public const string ItemsName = "Items";

		public const string DebtorDebtsName = "DebtorDebts";

		public const string MonetaryTransactionsName = "MonetaryTransactions";

		public const string AccountsName = "Accounts";

		public const string AccountTransactionsName = "AccountTransactions";

		public const string MailsName = "Mails";

		public const string MailInsName = "MailIns";

		public const string MailOutsName = "MailOuts";

		public const string MailOthersName = "MailOthers";

		public const string MailRegistriesName = "MailRegistries";

		public const string DebtorFamilyRowsName = "DebtorFamilyRows";

		public const string AcapStatementsName = "ACAP_Statements";

		/// <summary>
		/// Used only by TrySetColumnValue.
		/// </summary>
		private static readonly ILog log = LogManager.GetLogger(typeof(XmlTableHelper));

		/// <summary>
		/// Null until the first TableNames read fills it.
		/// </summary>
		private static IEnumerable<string> tableNames;
	}
}
