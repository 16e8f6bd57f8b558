/*
 * Fills report placeholders with text and XML fragments. NotifyUpdated takes each placeholder
 * item, upper-cases its key and compares it against a fixed set of StringTable keys. It writes the
 * chosen value back through the writer's A method, and keys it does not know go to the base class.
 * Table-style keys go to the static builders, which turn the key into a numeric code and sub-code
 * pair, load rows for the record, primary and debtor assignment as of the first period date, and
 * append one fragment per row. Instance fields and the shared static fields shape the output, so
 * they must be set before placeholders are filled.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Linq;
using System.Data;
using System.Xml;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Reports;

namespace App.Reporting2
{
	/// <summary>
	/// Marked visible to COM, so its public constants, fields and methods can also be reached from
	/// COM clients.
	/// </summary>
	[ComVisible(true)]
	public class ReportExporter : ReportBase
	{
		/// <summary>
		/// Each Include constant is a distinct bit combined into sections. For example, sections =
		/// 0x1 | 0x4 = 5 enables the header and totals fragments, while 5 &amp; 0x2 is 0, so the
		/// footer fragment is skipped.
		/// </summary>
		public const byte IncludeHeader = 0x1;

		public const byte IncludeFooter = 0x2;

		public const byte IncludeTotals = 0x4;

		public const byte IncludeDetails = 0x8;

		/// <summary>
		/// This bit only has an effect when DebtorRepository.HasDefaultDebtor also returns true for
		/// the debtor id.
		/// </summary>
		public const byte IncludeSummary = 0x10;

		/// <summary>
		/// Only element 0 is read, as the as-of date for every table builder and for the dXw key.
		/// It must hold at least one element before those keys are filled.
		/// </summary>
		private DateTime[] periodDates;

		/// <summary>
		/// Three outcomes for the dXv key: null gives one fixed value, text equal to
		/// StringTable.ao() gives another, and any other text is wrapped in CDATA between two fixed
		/// strings.
		/// </summary>
		private string note;

		/// <summary>
		/// Bitmask of the Include flags, tested only for the dxs key. Because it starts at 0, no
		/// optional fragment is emitted until bits are set.
		/// </summary>
		private byte sections = 0;

		/// <summary>
		/// Compared ordinally with StringTable.CachedString952() to choose between two fixed values
		/// for the dXV key.
		/// </summary>
		private string mode;

		private DateTime currentDate;

		/// <summary>
		/// Off has the value 0 and On has the value 1, by declaration order.
		/// </summary>
		public enum ToggleState
		{
			Off,
			On
		}

		/// <summary>
		/// Column labels matched by index to the six values DataSetLoader.GetRowColumns returns in
		/// BuildRecords. The loop there reads indexes 0 to 5, so this array must keep exactly six
		/// entries in the same order as those values.
		/// </summary>
		private static string[] columnNames = new string[6] { StringTable.dXs(), StringTable.dXT(), StringTable.dXt(), StringTable.dXU(), StringTable.aFj(), StringTable.dXu() };

		/// <summary>
		/// A Guid in string form, or empty for none. BuildSummary parses it with new Guid, so any
		/// non-empty value must be in a Guid format or that call throws. Because the field is
		/// static, every exporter instance shares it. The dxr key echoes it as it is.
		/// </summary>
		private static string selectedContactId = string.Empty;

		/// <summary>
		/// When true, BuildTotals builds its total format from the smallest Total instead of the
		/// default format string. The default of false keeps that default.
		/// </summary>
		private static bool useTotalPrecision = false;

		/// <summary>
		/// Shared by every instance and passed to BalanceCalculator from both BuildTotals and
		/// BuildStatistics. It is the only cash-flow input those calculations receive here.
		/// </summary>
		private static List<CashFlow> cashFlows = new List<CashFlow>();

		/// <summary>
		/// Written as a CDATA section for the dxR key, after the same character replacement every
		/// CDATA payload here receives.
		/// </summary>
		public string BodyText = string.Empty;

		/// <summary>
		/// Written for the dxt key through Conversions.ToString, which renders a Boolean in the
		/// Visual Basic style.
		/// </summary>
		public bool IsEnabled = false;

		/// <summary>
		/// Chooses a value for one placeholder item by comparing its upper-cased key C against
		/// StringTable keys in order, and the first match wins. Most branches only set value and
		/// fall through to the single write at the end. The output-folder branch writes with the
		/// flag true and returns, and unknown keys hand off to the base class and return, so
		/// neither of those is written twice. All comparisons use Operators.CompareString with
		/// TextCompare false, which is a binary, case-sensitive comparison that returns 0 on
		/// equality.
		/// </summary>
		protected override void NotifyUpdated(Guid id, InternalDataSet.FlagTable writer, ProjectRecord.ProjectItem item)
		{
			string value = string.Empty;
			// ToUpper uses the current culture. The StringTable keys compared below must therefore
			// be in the upper-case form to ever match.
			string key = item.C.ToUpper();
			if (Operators.CompareString(key, StringTable.dXV(), TextCompare: false) == 0)
			{
				// The mode field decides which of two fixed values the dXV key receives.
				if (Operators.CompareString(mode, StringTable.CachedString952(), TextCompare: false) == 0)
				{
					value = StringTable.dxU();
				}
				else
				{
					value = StringTable.dxu();
				}
			}
			else if (Operators.CompareString(key, StringTable.dXv(), TextCompare: false) == 0)
			{
				// Every CDATA payload in this class first has StringTable.bLA() replaced with
				// StringTable.bLa(), and the document is used only to create the section node,
				// whose OuterXml is taken as text.
				XmlDocument noteDocument = new XmlDocument();
				if (note == null)
				{
					value = StringTable.dxV();
				}
				else if (Operators.CompareString(note, StringTable.ao(), TextCompare: false) == 0)
				{
					value = StringTable.dxv();
				}
				else
				{
					value = StringTable.dxW() + noteDocument.CreateCDataSection(note.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dxw();
				}
			}
			else if (Operators.CompareString(key, StringTable.dXW(), TextCompare: false) == 0)
			{
				XmlDocument dateDocument = new XmlDocument();
				// The ownership type of the primary record decides the date source. The five
				// listed types use the expiry date of the first loan row, and any other type
				// writes the fixed text StringTable.aOQ() as CDATA.
				switch (RecordHelper.FindAssetType(GetPrimaryGuid(), null))
				{
				case RecordHelper.OwnershipType2.Secondary:
				case RecordHelper.OwnershipType2.b:
				case RecordHelper.OwnershipType2.Primary:
				case RecordHelper.OwnershipType2.d:
				case RecordHelper.OwnershipType2.e:
				{
					// Reads row 0 of the loan table, so at least one loan row must exist for these
					// ownership types.
					DateTime expiryDate = ProcedureService.GetExpiryDate(Loans().A[0]);
					// DateTime.MinValue stands for no expiry date, so the value stays empty and
					// the placeholder is written with an empty string.
					if (!DateTime.Equals(expiryDate, DateTime.MinValue))
					{
						value = dateDocument.CreateCDataSection((expiryDate.ToShortDateString() + StringTable.Ti()).Replace(StringTable.bLA(), StringTable.bLa())).OuterXml;
					}
					break;
				}
				default:
					value = dateDocument.CreateCDataSection(StringTable.aOQ().Replace(StringTable.bLA(), StringTable.bLa())).OuterXml;
					break;
				}
			}
			else if (Operators.CompareString(key, StringTable.dXw(), TextCompare: false) == 0)
			{
				XmlDocument xmlDocument = new XmlDocument();
				// Uses the first period date in the current culture's short date form, followed by
				// a fixed suffix.
				value = xmlDocument.CreateCDataSection((periodDates[0].ToShortDateString() + StringTable.Ti()).Replace(StringTable.bLA(), StringTable.bLa())).OuterXml;
			}
			else if (Operators.CompareString(key, StringTable.dXX(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dXx(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dXY(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dXy(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dXZ(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dXz(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxA(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxa(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxB(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxb(), TextCompare: false) == 0)
			{
				// Ten statistics keys. The upper-cased key is passed on, so BuildStatistics can
				// match it against the same StringTable keys to pick its code pair. abks is passed
				// as the debtor id and periodDates[0] as the as-of date.
				value = BuildStatistics(item.C.ToUpper(), RecordId, GetPrimaryGuid(), abks, periodDates[0]);
			}
			else if (Operators.CompareString(key, StringTable.dxC(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxc(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxD(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxd(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxE(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxe(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxF(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxf(), TextCompare: false) == 0)
			{
				// Eight record-list keys. BuildRecords has its own key-to-code table and does not
				// go through ResolveCodes.
				value = BuildRecords(item.C.ToUpper(), RecordId, GetPrimaryGuid(), abks, periodDates[0]);
			}
			else if (Operators.CompareString(key, StringTable.dxG(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxg(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxH(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxh(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxI(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxi(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxJ(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxj(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxK(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxk(), TextCompare: false) == 0)
			{
				// Ten summary keys. ResolveCodes accepts each of them paired with one of the
				// totals keys below, so a summary key and its totals counterpart always resolve to
				// the same code pair.
				value = BuildSummary(item.C.ToUpper(), RecordId, GetPrimaryGuid(), abks, periodDates[0]);
			}
			else if (Operators.CompareString(key, StringTable.dxL(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxl(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxM(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxm(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxN(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxn(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxO(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxo(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxP(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxp(), TextCompare: false) == 0)
			{
				// Ten totals keys. The two whose code resolves through MapStatusToCode with status
				// 3 also turn on the notes output in BuildTotals.
				value = BuildTotals(item.C.ToUpper(), RecordId, GetPrimaryGuid(), abks, periodDates[0]);
			}
			else if (Operators.CompareString(key, StringTable.dxQ(), TextCompare: false) == 0 || Operators.CompareString(key, StringTable.dxq(), TextCompare: false) == 0)
			{
				// Two breakdown keys. BuildBreakdown only checks whether the key contains
				// StringTable.dyC() to choose between transfer codes 44 and 43.
				value = BuildBreakdown(item.C.ToUpper(), RecordId, GetPrimaryGuid(), abks, periodDates[0]);
			}
			else if (Operators.CompareString(key, StringTable.dxR(), TextCompare: false) == 0)
			{
				XmlDocument bodyDocument = new XmlDocument();
				// Appended to the empty starting value, so the result is just the CDATA-wrapped
				// body text.
				value += bodyDocument.CreateCDataSection(BodyText.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml;
			}
			else if (Operators.CompareString(key, StringTable.dxr(), TextCompare: false) == 0)
			{
				value = selectedContactId;
			}
			else if (Operators.CompareString(key, StringTable.dxS(), TextCompare: false) == 0)
			{
				// Reports whether the debtor has a default debtor, as a Visual Basic Boolean
				// string.
				value += Conversions.ToString(DebtorRepository.HasDefaultDebtor(abks, null));
			}
			else if (Operators.CompareString(key, StringTable.dxs(), TextCompare: false) == 0)
			{
				// Fragments are appended in a fixed order (header, footer, totals, details,
				// summary), whatever order the bits were set in. For example, sections = 0x1F with
				// no default debtor yields only the first four fragments.
				if ((sections & IncludeHeader) == IncludeHeader)
				{
					value += StringTable.dxX();
				}
				if ((sections & IncludeFooter) == IncludeFooter)
				{
					value += StringTable.dxx();
				}
				if ((sections & IncludeTotals) == IncludeTotals)
				{
					value += StringTable.dxY();
				}
				if ((sections & IncludeDetails) == IncludeDetails)
				{
					value += StringTable.dxy();
				}
				if ((sections & IncludeSummary) == IncludeSummary && DebtorRepository.HasDefaultDebtor(abks, null))
				{
					value += StringTable.dxZ();
				}
			}
			else if (Operators.CompareString(key, StringTable.dxT(), TextCompare: false) == 0)
			{
				// The output folder is wrapped between two fixed strings and written with the flag
				// set to true. The method returns at once so the final write with the flag false
				// does not run a second time for this item.
				value = StringTable.bzq() + GetOutputFolder() + StringTable.bzQ();
				writer.A(id, item.b, item.C, item.a, item.B, value, item.c, true, item.E);
				return;
			}
			else if (Operators.CompareString(key, StringTable.dxt(), TextCompare: false) == 0)
			{
				value = Conversions.ToString(IsEnabled);
			}
			else
			{
				// Keys not handled here are delegated to the base class, which does its own
				// writing. The return skips the write below.
				base.NotifyUpdated(id, writer, item);
				return;
			}
			// One write per handled key, carrying the item's own fields unchanged apart from the
			// computed value.
			writer.A(id, item.b, item.C, item.a, item.B, value, item.c, false, item.E);
		}

		/// <summary>
		/// Shared helper for the replace-then-wrap step. The CDATA node is never appended to the
		/// document, so only its OuterXml markup is returned.
		/// </summary>
		private static string ToCData(string text, XmlDocument document)
		{
			return document.CreateCDataSection(text.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml;
		}

		/// <summary>
		/// Builds one row fragment per sorted link for the key's code pair. Unlike ResolveCodes,
		/// the pairs here are fixed: 41/1, 42/1, 43 with 1, 2 or 4, and 44 with 1, 2 or 4. A key
		/// matching none of them leaves the pair at 0/0 for the loader. The result is an empty
		/// string when no rows come back.
		/// </summary>
		public static string BuildRecords(string section, Guid recordId, Guid primaryId, Guid debtorId, DateTime onDate)
		{
			StringBuilder stringBuilder = new StringBuilder();
			XmlDocument xmlDocument = new XmlDocument();
			byte code = 0;
			byte subCode = 0;
			if (Operators.CompareString(section, StringTable.dxC(), TextCompare: false) == 0)
			{
				code = 41;
				subCode = 1;
			}
			else if (Operators.CompareString(section, StringTable.dxc(), TextCompare: false) == 0)
			{
				code = 42;
				subCode = 1;
			}
			else if (Operators.CompareString(section, StringTable.dxD(), TextCompare: false) == 0)
			{
				code = 43;
				subCode = 1;
			}
			else if (Operators.CompareString(section, StringTable.dxd(), TextCompare: false) == 0)
			{
				code = 43;
				subCode = 2;
			}
			else if (Operators.CompareString(section, StringTable.dxE(), TextCompare: false) == 0)
			{
				code = 43;
				subCode = 4;
			}
			else if (Operators.CompareString(section, StringTable.dxe(), TextCompare: false) == 0)
			{
				code = 44;
				subCode = 1;
			}
			else if (Operators.CompareString(section, StringTable.dxF(), TextCompare: false) == 0)
			{
				code = 44;
				subCode = 2;
			}
			else if (Operators.CompareString(section, StringTable.dxf(), TextCompare: false) == 0)
			{
				code = 44;
				subCode = 4;
			}
			// The loader also applies the as-of date, and the fragments keep whatever order it
			// returns.
			IList<CreditorRegistryDataSet.CreditorRow> source = global::Reporting.ReportBuilder.LoadSortedLinks(new global::Reporting.Assignment(recordId, primaryId, debtorId), code, subCode, onDate);
			// The booking, registry and manager text are loaded once per call and reused for the
			// label of every row. They are only loaded when there is at least one row.
			if (source.Count() > 0)
			{
				// Takes row 0 of the loaded booking, so a booking must exist whenever links exist.
				ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadBooking(recordId, primaryId, debtorId).A[0];
				CreditorRegistryDataSet registry = AmountQueries.LoadByIdFiltered(procedure.IdentifierValue4, false, null);
				string managerText = DebtorRepository2.A(procedure.A, true, (ManagerDataSet)null, false, null);
				foreach (CreditorRegistryDataSet.CreditorRow row in source)
				{
					// Each row fragment opens with StringTable.bsa() and closes with
					// StringTable.bsS(). The other builders use the same pair.
					stringBuilder.Append(StringTable.bsa());
					// Each optional attribute is emitted only when its paired null check is false.
					// Typed DataSet rows throw when a null column is read through its property.
					if (!row.IsValue4Null())
					{
						stringBuilder.AppendFormat(StringTable.dxz(), row.C);
					}
					if (!row.IsValue5Null())
					{
						stringBuilder.Append(StringTable.dYA() + Conversions.ToString(row.c) + StringTable.dYa());
					}
					if (!row.IsValue1Null())
					{
						stringBuilder.AppendFormat(StringTable.dYB(), row.a);
					}
					if (!row.IsValue3Null())
					{
						stringBuilder.Append(StringTable.dYb() + Conversions.ToString(row.b) + StringTable.dYC());
					}
					IList<string> columns = DataSetLoader.GetRowColumns(row);
					int index = 0;
					// A do-while loop with indexes 0 to 5, so it always runs six times.
					// GetRowColumns must return at least six entries, and any empty entry is
					// skipped instead of written as an empty column.
					do
					{
						if (Operators.CompareString(columns[index], string.Empty, TextCompare: false) != 0)
						{
							stringBuilder.AppendFormat(StringTable.dYc(), columnNames[index], ToCData(columns[index], xmlDocument));
						}
						checked
						{
							index++;
						}
					}
					while (index <= 5);
					stringBuilder.Append(StringTable.dYD());
					// The wrapping strings StringTable.dYD() and StringTable.dYd() are written
					// even when the label is empty, and then only the CDATA payload is left out.
					string text = DataSetLoader2.BuildLabel(row, registry, procedure.f, managerText, code, subCode);
					if (!string.IsNullOrEmpty(text))
					{
						stringBuilder.Append(xmlDocument.CreateCDataSection(text.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml);
					}
					stringBuilder.Append(StringTable.dYd());
					stringBuilder.Append(StringTable.bsS());
				}
			}
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Loads holdings for the resolved code pair and splits them in two. Rows with a null
		/// Column45 are kept as they are. The other rows are sorted by SupplierId and Sequence and
		/// folded so that each supplier keeps only its first row, whose Title becomes the
		/// supplier's sequences joined with StringTable.aaT(). For example, supplier A rows with
		/// sequences 1 and 3 plus supplier B with sequence 2 yield A's first row titled "1",
		/// separator, "3" and B's row titled "2". Both groups are then ordered and written.
		/// </summary>
		public static string BuildSummary(string section, Guid recordId, Guid primaryId, Guid debtorId, DateTime onDate)
		{
			StringBuilder stringBuilder = new StringBuilder();
			XmlDocument xmlDocument = new XmlDocument();
			byte code = 0;
			byte subCode = 0;
			ResolveCodes(section, ref code, ref subCode);
			IList<CreditorRegistryDataSet.CreditorRegistryRow> source = global::Reporting.ReportBuilder.LoadHoldings(new global::Reporting.Assignment(recordId, primaryId, debtorId), code, subCode, onDate, null);
			List<CreditorRegistryDataSet.CreditorRegistryRow> firstSequence = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
			firstSequence.AddRange(from t in source
				where !t.IsColumn45Null()
				orderby t.SupplierId, t.Sequence
				select t);
			List<CreditorRegistryDataSet.CreditorRegistryRow> list = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
			list.AddRange(source.Where((CreditorRegistryDataSet.CreditorRegistryRow t) => t.IsColumn45Null()));
			if (firstSequence.Count() > 0)
			{
				Guid contactId = Guid.Empty;
				// An empty selection leaves contactId as Guid.Empty. In that case, rows whose
				// ContactId is Guid.Empty also match in the loop below.
				if (Operators.CompareString(selectedContactId, string.Empty, TextCompare: false) != 0)
				{
					contactId = new Guid(selectedContactId);
				}
				// The first sorted row starts the first group and becomes its representative.
				Guid supplierId = firstSequence.First().SupplierId;
				CreditorRegistryDataSet.CreditorRegistryRow current = firstSequence.First();
				string sequences = string.Empty;
				foreach (CreditorRegistryDataSet.CreditorRegistryRow item in firstSequence)
				{
					// A change of supplier closes the current group. Its joined sequences are
					// stored in the representative's Title, and the representative is added to the
					// output list.
					if (item.SupplierId != supplierId)
					{
						current.Title = sequences;
						list.Add(current);
						supplierId = item.SupplierId;
						current = item;
						sequences = string.Empty;
					}
					if (!string.IsNullOrEmpty(sequences))
					{
						sequences += StringTable.aaT();
					}
					sequences += item.Sequence.ToString();
					// If any row in the group carries the selected contact, its contact and
					// creditor ids are copied onto the representative row. This changes that
					// DataRow in place.
					if (item.ContactId == contactId)
					{
						current.ContactId = contactId;
						current.CreditorId = item.CreditorId;
					}
				}
				// The last group is still open when the loop ends and is flushed here.
				current.Title = sequences;
				list.Add(current);
			}
			// Ungrouped rows and group representatives are ordered together by Count and then by
			// StartDate2.
			foreach (CreditorRegistryDataSet.CreditorRegistryRow item2 in list.OrderBy((CreditorRegistryDataSet.CreditorRegistryRow t) => t.Count).ThenBy((CreditorRegistryDataSet.CreditorRegistryRow t) => t.StartDate2)
				.ToList())
			{
				stringBuilder.Append(StringTable.bsa());
				if (!item2.IsOwnerNull())
				{
					stringBuilder.Append(StringTable.dYE() + Conversions.ToString(item2.Count) + StringTable.dYe());
				}
				if (!item2.IsTitleNull())
				{
					stringBuilder.Append(StringTable.dYA() + Conversions.ToString(item2.StartDate2) + StringTable.dYa());
				}
				if (!item2.IsColumn02Null())
				{
					stringBuilder.AppendFormat(StringTable.dYB(), item2.ContactId);
				}
				// A non-empty joined Title takes precedence over the row's own Sequence.
				if (!item2.IsColumn50Null() && !string.IsNullOrEmpty(item2.Title))
				{
					stringBuilder.Append(StringTable.dYb() + item2.Title + StringTable.dYC());
				}
				else if (!item2.IsColumn08Null())
				{
					stringBuilder.Append(StringTable.dYb() + Conversions.ToString(item2.Sequence) + StringTable.dYC());
				}
				if (!item2.IsCategoryNull())
				{
					stringBuilder.Append(StringTable.dYF() + Conversions.ToString(item2.Amount) + StringTable.dYf());
				}
				if (!item2.IsKindNull())
				{
					stringBuilder.Append(StringTable.dYG() + xmlDocument.CreateCDataSection(item2.Title2.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dYg());
				}
				if (!item2.IsLevelNull())
				{
					stringBuilder.Append(StringTable.dYH() + xmlDocument.CreateCDataSection(item2.Address.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dYh());
				}
				if (!item2.IsReferenceNull())
				{
					stringBuilder.Append(StringTable.dYI() + xmlDocument.CreateCDataSection(Conversions.ToString(item2.EndDate).Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dYi());
				}
				if (!item2.IsStatusNull())
				{
					// Fee2 is formatted with CommonHelpers.DoubleToText, and then StringTable.d()
					// is replaced with StringTable.dYj() before wrapping. The other amount columns
					// are handled the same way.
					stringBuilder.Append(StringTable.dYJ() + xmlDocument.CreateCDataSection(CommonHelpers.DoubleToText(Convert.ToDouble(item2.Fee2)).Replace(StringTable.d(), StringTable.dYj())).OuterXml + StringTable.dYK());
				}
				if (!item2.IsIndexNull())
				{
					stringBuilder.Append(StringTable.dYk() + xmlDocument.CreateCDataSection(item2.Phone.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dYL());
				}
				if (!item2.IsColumn48Null())
				{
					stringBuilder.Append(StringTable.dYl() + xmlDocument.CreateCDataSection(item2.Language.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dYM());
				}
				// Extra status block only for dxI and dxK, which ResolveCodes maps with status 3
				// under codes 43 and 44.
				if (Operators.CompareString(section, StringTable.dxI(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxK(), TextCompare: false) == 0)
				{
					CreditorRegistryDataSet registry = new CreditorRegistryDataSet();
					// Ungrouped rows are filled through FillLogged and grouped rows through
					// LoadRecord, both by ReferenceId3.
					if (item2.IsColumn45Null())
					{
						AmountQueries.FillLogged(item2.ReferenceId3, registry, null, null);
					}
					else
					{
						registry = AmountQueries.LoadRecord(item2.ReferenceId3, null);
					}
					// An empty registry throws and aborts the whole summary build, not just this
					// row.
					if (registry.a.RowCount == 0)
					{
						throw new Exception(StringTable.dYm());
					}
					CreditorRegistryDataSet.CreditorRegistryRow first = registry.a.First();
					int status = first.StatusCode;
					int priority = first.Priority;
					bool hasDefaultDebtor = DebtorRepository.HasDefaultDebtor(debtorId, null);
					// The article depends on priority, status and default debtor. For example,
					// priority 1 and status 3 with no default debtor gives 8. Priority 2 and
					// status 3 with a default debtor gives 25. Status 10 is ordinary either way,
					// so it gives 8 or 12. Any other combination gives 0, and then no article is
					// written.
					bool isOrdinary = (status == 3 && !hasDefaultDebtor) || status == 10;
					int article;
					if (priority == 1 && isOrdinary)
					{
						article = 8;
					}
					else if (priority == 2 && isOrdinary)
					{
						article = 12;
					}
					else if (priority == 1 && hasDefaultDebtor && status == 3)
					{
						article = 21;
					}
					else if (priority == 2 && hasDefaultDebtor && status == 3)
					{
						article = 25;
					}
					else
					{
						article = 0;
					}
					// The status is remapped only after the article is chosen. The order matters:
					// 3 becomes 4 first, so a status of 10 becomes 3 and stays there. With the two
					// checks swapped, 10 would end up as 4.
					if (hasDefaultDebtor && status == 3)
					{
						status = 4;
					}
					if (hasDefaultDebtor && status == 10)
					{
						status = 3;
					}
					stringBuilder.Append(StringTable.dYN());
					if (!first.IsCategoryNull())
					{
						stringBuilder.Append(StringTable.and() + Conversions.ToString(first.Amount) + StringTable.dYn());
					}
					// Status and priority are written in two blocks. The second block, after the
					// sequence list, writes article minus 1, so an article of 12 appears as 12 and
					// then 11.
					stringBuilder.Append(StringTable.and() + Conversions.ToString(status) + StringTable.dYO());
					stringBuilder.Append(StringTable.and() + Conversions.ToString(first.Priority) + StringTable.azJ());
					if (article != 0)
					{
						stringBuilder.Append(StringTable.dYo() + Conversions.ToString(article) + StringTable.BIT());
					}
					stringBuilder.Append(StringTable.dYP());
					stringBuilder.Append(StringTable.dYp() + xmlDocument.CreateCDataSection(CommonHelpers.DoubleToText(Convert.ToDouble(first.Fee2)).Replace(StringTable.d(), StringTable.dYj())).OuterXml + StringTable.dYQ());
					string str = string.Empty;
					// Concatenates every registry row's sequence, each between StringTable.and()
					// and StringTable.dEc().
					str = string.Concat(registry.a.Select((CreditorRegistryDataSet.CreditorRegistryRow t) => StringTable.and() + t.Sequence.ToString() + StringTable.dEc()).ToArray());
					stringBuilder.Append(StringTable.dYq());
					stringBuilder.Append(str);
					stringBuilder.Append(StringTable.and() + Conversions.ToString(status) + StringTable.dYO());
					stringBuilder.Append(StringTable.and() + Conversions.ToString(first.Priority) + StringTable.azJ());
					if (article != 0)
					{
						stringBuilder.Append(StringTable.dYo() + Conversions.ToString(checked(article - 1)) + StringTable.BIT());
					}
					stringBuilder.Append(StringTable.dYR());
					first = null;
					if (!item2.IsTypeNull())
					{
						stringBuilder.Append(StringTable.dYr() + xmlDocument.CreateCDataSection(item2.Code.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dYS());
					}
					if (!item2.IsZoneNull())
					{
						// Rate is formatted with the format string StringTable.uE(), the same one
						// the breakdown and ratio columns use.
						stringBuilder.Append(StringTable.dYs() + xmlDocument.CreateCDataSection(item2.Rate.ToString(StringTable.uE())).OuterXml + StringTable.dYT());
					}
				}
				// This check sits outside the section-specific block, so it applies to every
				// summary key.
				if (!item2.IsGradeNull())
				{
					stringBuilder.AppendFormat(StringTable.dYt(), xmlDocument.CreateCDataSection(item2.City2.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml);
				}
				stringBuilder.Append(StringTable.bsS());
			}
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Loads holdings across all dates through DateTime.MaxValue and materializes them with
		/// ToList. BalanceCalculator then builds entries as of onDate using the shared cashFlows,
		/// and the entries are sorted with EntryComparer before output. withNotes is true only for
		/// dxN and dxP.
		/// </summary>
		public static string BuildTotals(string section, Guid recordId, Guid primaryId, Guid debtorId, DateTime onDate)
		{
			StringBuilder stringBuilder = new StringBuilder();
			XmlDocument xmlDocument = new XmlDocument();
			byte code = 0;
			byte subCode = 0;
			ResolveCodes(section, ref code, ref subCode);
			global::Reporting.Assignment assignment = new global::Reporting.Assignment(recordId, primaryId, debtorId);
			bool withNotes = Operators.CompareString(section, StringTable.dxN(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxP(), TextCompare: false) == 0;
			IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> holdings = global::Reporting.ReportBuilder.LoadHoldings(assignment, code, subCode, DateTime.MaxValue, null).ToList();
			IEnumerable<CreditorRegistryDataSet.CreditorRow2> collection = BalanceCalculator.BuildEntries(assignment, code, subCode, withNotes, onDate, holdings, cashFlows, true, null);
			List<CreditorRegistryDataSet.CreditorRow2> list = new List<CreditorRegistryDataSet.CreditorRow2>();
			list.AddRange(collection);
			list = list.OrderBy((CreditorRegistryDataSet.CreditorRow2 t) => t, new EntryComparer()).ToList();
			// By default the total format string is StringTable.dYU(). With useTotalPrecision and
			// at least one entry, a format string is built instead from the decimals counted on
			// the smallest Total multiplied by 100.
			int precision = 2;
			string text = StringTable.dYU();
			if (useTotalPrecision && list.Count() > 0)
			{
				// The Count guard is needed because Enumerable.Min throws on an empty sequence of
				// decimals.
				precision = TextUtils.CountSignificantDecimals(decimal.Multiply(list.Min((CreditorRegistryDataSet.CreditorRow2 t) => t.Total), new decimal(100)));
				text = StringTable.dYu() + Conversions.ToString(precision) + StringTable.Lp();
			}
			foreach (CreditorRegistryDataSet.CreditorRow2 item in list)
			{
				stringBuilder.Append(StringTable.bsa());
				if (!item.IsColBNull())
				{
					stringBuilder.Append(StringTable.dYE() + Conversions.ToString(item.Number) + StringTable.dYe());
				}
				if (!item.IsColCNull() && !(item.RegistryId == Guid.Empty))
				{
					stringBuilder.Append(StringTable.dYA() + Conversions.ToString(item.CreatedDate) + StringTable.dYa());
				}
				if (!item.IsColHNull())
				{
					stringBuilder.AppendFormat(StringTable.dYB(), item.LinkId);
				}
				// One registry lookup per entry. A null result or a null Column45 falls back to
				// the entry's own Sequence.
				CreditorRegistryDataSet.CreditorRegistryRow entry = AmountQueries.LoadFirst(item.AltId, null);
				if (entry != null && !entry.IsColumn45Null())
				{
					// For a grouped registry entry, the sequence column lists all of its
					// supplier's sequences, as BuildSummary's titles do.
					stringBuilder.Append(StringTable.dYb() + JoinSequenceNumbers(entry) + StringTable.dYC());
				}
				else if (!item.IsColhNull())
				{
					stringBuilder.Append(StringTable.dYb() + Conversions.ToString(item.Sequence) + StringTable.dYC());
				}
				if (!item.IsColINull())
				{
					stringBuilder.Append(StringTable.dYF() + Conversions.ToString(item.Rank) + StringTable.dYf());
				}
				if (!item.IsColbNull())
				{
					stringBuilder.Append(StringTable.dYl() + xmlDocument.CreateCDataSection(item.Name.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dYM());
				}
				if (!item.IsColdNull())
				{
					stringBuilder.Append(StringTable.dYV() + xmlDocument.CreateCDataSection(CommonHelpers.DoubleToText(Convert.ToDouble(item.Amount)).Replace(StringTable.d(), StringTable.dYj())).OuterXml + StringTable.dYv());
				}
				if (withNotes)
				{
					stringBuilder.Append(StringTable.dYq()).Append(item.Note).Append(StringTable.dYR());
				}
				// A zero total is written as the fixed text StringTable.btn() instead of a
				// formatted zero.
				string arg = StringTable.btn();
				if (decimal.Compare(item.Total, decimal.Zero) != 0)
				{
					arg = string.Format(text, item.Total);
				}
				stringBuilder.Append(StringTable.dYW() + xmlDocument.CreateCDataSection(arg).OuterXml + StringTable.dYw());
				// Entries with an empty RegistryId omit balance, created date and modified date.
				if (!(item.RegistryId == Guid.Empty))
				{
					stringBuilder.Append(StringTable.dYX() + xmlDocument.CreateCDataSection(CommonHelpers.DoubleToText(item.Balance).Replace(StringTable.d(), StringTable.dYj())).OuterXml + StringTable.dYx());
				}
				if (!item.IsColcNull() && !(item.RegistryId == Guid.Empty))
				{
					stringBuilder.Append(StringTable.dYY() + xmlDocument.CreateCDataSection(Conversions.ToString(item.ModifiedDate)).OuterXml + StringTable.dYy());
				}
				if (!item.IsColjNull())
				{
					stringBuilder.Append(StringTable.dYZ() + xmlDocument.CreateCDataSection(Conversions.ToString(item.DueDate)).OuterXml + StringTable.dYz());
				}
				if (!item.IsColKNull())
				{
					stringBuilder.Append(StringTable.dyA() + xmlDocument.CreateCDataSection(item.Title.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dya());
				}
				if (!item.IsColDNull())
				{
					stringBuilder.Append(StringTable.dYD() + xmlDocument.CreateCDataSection(item.Code.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dYd());
				}
				if (!item.IsColkNull())
				{
					stringBuilder.Append(StringTable.dyB() + xmlDocument.CreateCDataSection(item.Remark.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dyb());
				}
				stringBuilder.Append(StringTable.bsS());
			}
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Writes one fragment per transfer row as of onDate. A key containing StringTable.dyC()
		/// loads transfer code 44, and any other key loads 43. No sub-code is involved.
		/// </summary>
		public static string BuildBreakdown(string section, Guid recordId, Guid primaryId, Guid debtorId, DateTime onDate)
		{
			StringBuilder stringBuilder = new StringBuilder();
			XmlDocument xmlDocument = new XmlDocument();
			global::Reporting.Assignment assignment = new global::Reporting.Assignment(recordId, primaryId, debtorId);
			IEnumerable<CreditorRegistryDataSet.CreditorAccountRow> enumerable = null;
			if (section.Contains(StringTable.dyC()))
			{
				enumerable = global::Reporting.ReportBuilder.LoadTransfers(assignment, onDate, 44);
			}
			else
			{
				enumerable = global::Reporting.ReportBuilder.LoadTransfers(assignment, onDate, 43);
			}
			foreach (CreditorRegistryDataSet.CreditorAccountRow item in enumerable)
			{
				stringBuilder.Append(StringTable.bsa());
				if (!item.IsNumberNull())
				{
					stringBuilder.Append(StringTable.dYE() + Conversions.ToString(item.Number) + StringTable.dYe());
				}
				if (!item.IsColumn2Null())
				{
					stringBuilder.Append(StringTable.dYA() + Conversions.ToString(item.Date) + StringTable.dYa());
				}
				if (!item.IsColumn11Null())
				{
					stringBuilder.AppendFormat(StringTable.dYB(), item.TaxId);
				}
				if (!item.IsColumn12Null())
				{
					stringBuilder.Append(StringTable.dYb() + Conversions.ToString(item.Version) + StringTable.dYC());
				}
				if (!item.IsColumn13Null())
				{
					stringBuilder.Append(StringTable.dYF() + Conversions.ToString(item.Sequence) + StringTable.dYf());
				}
				if (!item.IsCodeNull())
				{
					stringBuilder.Append(StringTable.dyc() + xmlDocument.CreateCDataSection(item.Code.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dyD());
				}
				if (!item.IsColumn4Null())
				{
					stringBuilder.Append(StringTable.dyd() + xmlDocument.CreateCDataSection(CommonHelpers.DoubleToText(Convert.ToDouble(item.Balance)).Replace(StringTable.d(), StringTable.dYj())).OuterXml + StringTable.dyE());
				}
				// A null rate column still produces the rate element, holding StringTable.btn(),
				// so every row has that element.
				if (item.IsColumn8Null())
				{
					stringBuilder.Append(StringTable.dYW() + xmlDocument.CreateCDataSection(StringTable.btn()).OuterXml + StringTable.dYw());
				}
				else
				{
					stringBuilder.Append(StringTable.dYW() + xmlDocument.CreateCDataSection(item.Rate.ToString(StringTable.uE())).OuterXml + StringTable.dYw());
				}
				if (!item.IsColumn3Null())
				{
					stringBuilder.Append(StringTable.dYD() + xmlDocument.CreateCDataSection(item.Description.Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dYd());
				}
				stringBuilder.Append(StringTable.bsS());
			}
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Each branch accepts one summary key and one totals key. Codes 41 and 42 always use
		/// sub-code 1, while code 43 and code 44 map statuses 1 to 4 through
		/// AmountQueries.MapStatusToCode. An unmatched key leaves the caller's values, 0 and 0 in
		/// all callers here, unchanged.
		/// </summary>
		private static void ResolveCodes(string section, ref byte code, ref byte subCode)
		{
			if (Operators.CompareString(section, StringTable.dxG(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxL(), TextCompare: false) == 0)
			{
				code = 41;
				subCode = 1;
			}
			else if (Operators.CompareString(section, StringTable.dxg(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxl(), TextCompare: false) == 0)
			{
				code = 42;
				subCode = 1;
			}
			else if (Operators.CompareString(section, StringTable.dxH(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxM(), TextCompare: false) == 0)
			{
				code = 43;
				subCode = AmountQueries.MapStatusToCode(code, 1L);
			}
			else if (Operators.CompareString(section, StringTable.dxh(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxm(), TextCompare: false) == 0)
			{
				code = 43;
				subCode = AmountQueries.MapStatusToCode(code, 2L);
			}
			else if (Operators.CompareString(section, StringTable.dxI(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxN(), TextCompare: false) == 0)
			{
				code = 43;
				subCode = AmountQueries.MapStatusToCode(code, 3L);
			}
			else if (Operators.CompareString(section, StringTable.dxi(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxn(), TextCompare: false) == 0)
			{
				code = 43;
				subCode = AmountQueries.MapStatusToCode(code, 4L);
			}
			else if (Operators.CompareString(section, StringTable.dxJ(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxO(), TextCompare: false) == 0)
			{
				code = 44;
				subCode = AmountQueries.MapStatusToCode(code, 1L);
			}
			else if (Operators.CompareString(section, StringTable.dxj(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxo(), TextCompare: false) == 0)
			{
				code = 44;
				subCode = AmountQueries.MapStatusToCode(code, 2L);
			}
			else if (Operators.CompareString(section, StringTable.dxK(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxP(), TextCompare: false) == 0)
			{
				code = 44;
				subCode = AmountQueries.MapStatusToCode(code, 3L);
			}
			else if (Operators.CompareString(section, StringTable.dxk(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dxp(), TextCompare: false) == 0)
			{
				code = 44;
				subCode = AmountQueries.MapStatusToCode(code, 4L);
			}
		}

		/// <summary>
		/// Maps the key to a code pair, this time including sub-code 3. It gathers counts and
		/// amounts from a SalesReport for the assignment as of onDate and writes them, together
		/// with a ratio, as one fragment.
		/// </summary>
		public static string BuildStatistics(string section, Guid recordId, Guid primaryId, Guid debtorId, DateTime onDate)
		{
			byte code = 0;
			byte subCode = 0;
			StringBuilder stringBuilder = new StringBuilder();
			XmlDocument xmlDocument = new XmlDocument();
			string activeCount = string.Empty;
			string eligibleCount = string.Empty;
			string recordCount = string.Empty;
			global::Reporting.Assignment assignment = new global::Reporting.Assignment(recordId, primaryId, debtorId);
			App.Reporting.SalesReport salesReport = new App.Reporting.SalesReport(assignment);
			if (Operators.CompareString(section, StringTable.dXX(), TextCompare: false) == 0)
			{
				code = 41;
				subCode = 1;
			}
			else if (Operators.CompareString(section, StringTable.dXx(), TextCompare: false) == 0)
			{
				code = 42;
				subCode = 1;
			}
			else if (Operators.CompareString(section, StringTable.dXY(), TextCompare: false) == 0)
			{
				code = 43;
				subCode = 1;
			}
			else if (Operators.CompareString(section, StringTable.dXy(), TextCompare: false) == 0)
			{
				code = 43;
				subCode = 2;
			}
			else if (Operators.CompareString(section, StringTable.dXZ(), TextCompare: false) == 0)
			{
				code = 43;
				subCode = 3;
			}
			else if (Operators.CompareString(section, StringTable.dXz(), TextCompare: false) == 0)
			{
				code = 43;
				subCode = 4;
			}
			else if (Operators.CompareString(section, StringTable.dxA(), TextCompare: false) == 0)
			{
				code = 44;
				subCode = 1;
			}
			else if (Operators.CompareString(section, StringTable.dxa(), TextCompare: false) == 0)
			{
				code = 44;
				subCode = 2;
			}
			else if (Operators.CompareString(section, StringTable.dxB(), TextCompare: false) == 0)
			{
				code = 44;
				subCode = 3;
			}
			else if (Operators.CompareString(section, StringTable.dxb(), TextCompare: false) == 0)
			{
				code = 44;
				subCode = 4;
			}
			long num = salesReport.CountActiveRecords(code, subCode, onDate, false);
			activeCount = num.ToString();
			int num2 = salesReport.CountEligible(code, subCode, onDate, false);
			eligibleCount = num2.ToString();
			num = salesReport.CountRecords(code, subCode, onDate);
			recordCount = num.ToString();
			double allocated = Convert.ToDouble(salesReport.Batch(code, subCode, onDate, false));
			double total = (double)salesReport.SumAllocations(code, subCode, onDate, false);
			// Rows filtered by date under the mapped status are then kept only if StatusCode
			// equals code and Priority equals subCode.
			IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> enumerable = BalanceCalculator.FilterItemsByDate(assignment, code, AmountQueries.MapStatusToCode(code, subCode), onDate, false).Where((CreditorRegistryDataSet.CreditorRegistryRow t) => t.StatusCode == code && t.Priority == subCode).ToList();
			// The total comes from CalculateTotalAmount, using those filtered rows and the shared
			// cashFlows.
			total = BalanceCalculator.CalculateTotalAmount(assignment, code, subCode, onDate, enumerable, cashFlows);
			double salesTotal = 0.0;
			// A sales total is only computed for codes 43 and 44. For any other code it stays 0.0.
			if (code == 43 || code == 44)
			{
				salesTotal = Convert.ToDouble(salesReport.ComputeSalesTotal(code, onDate, false, 0, 0));
			}
			double ratio;
			try
			{
				// Keys dXX and dXx (codes 41 and 42) divide by the allocated amount, and all
				// others divide by the sales total. Division of doubles by zero does not throw: 50
				// / 0 gives Infinity and 0 / 0 gives NaN, and the check further down handles both.
				ratio = ((Operators.CompareString(section, StringTable.dXX(), TextCompare: false) == 0 || Operators.CompareString(section, StringTable.dXx(), TextCompare: false) == 0) ? (total / allocated) : (total / salesTotal));
			}
			catch (Exception ex)
			{
				// Visual Basic error bookkeeping around the fallback: any exception sets the ratio
				// to 0.
				ProjectData.SetProjectError(ex);
				ratio = 0.0;
				ProjectData.ClearProjectError();
			}
			stringBuilder.Append(StringTable.dye() + activeCount + StringTable.dyF());
			stringBuilder.Append(StringTable.dyf() + eligibleCount + StringTable.dyG());
			// Amounts get the same two replacements as elsewhere before CDATA wrapping.
			stringBuilder.Append(StringTable.dyg() + xmlDocument.CreateCDataSection(CommonHelpers.DoubleToText(allocated).Replace(StringTable.d(), StringTable.dYj()).Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dyH());
			stringBuilder.Append(StringTable.dyh() + xmlDocument.CreateCDataSection(CommonHelpers.DoubleToText(total).Replace(StringTable.d(), StringTable.dYj()).Replace(StringTable.bLA(), StringTable.bLa())).OuterXml + StringTable.dyI());
			// An infinite or NaN ratio is written as StringTable.btn() instead of a number.
			if (double.IsInfinity(ratio) || double.IsNaN(ratio))
			{
				stringBuilder.Append(StringTable.dYW() + xmlDocument.CreateCDataSection(StringTable.btn()).OuterXml + StringTable.dYw());
			}
			else
			{
				stringBuilder.Append(StringTable.dYW() + xmlDocument.CreateCDataSection(ratio.ToString(StringTable.uE())).OuterXml + StringTable.dYw());
			}
			stringBuilder.Append(StringTable.dyi() + recordCount + StringTable.dyJ());
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Loads every registry row for the entry's SupplierId, orders them by Sequence and joins
		/// the non-null sequences with StringTable.aaT(). For example, rows with sequences 3, 1 and
		/// a null give "1", separator, "3". With no rows the result is an empty string.
		/// </summary>
		private static string JoinSequenceNumbers(CreditorRegistryDataSet.CreditorRegistryRow entry)
		{
			string result = string.Empty;
			CreditorRegistryDataSet.CreditorTable table = AmountQueries.LoadRecord(entry.SupplierId, null).a;
			if (table.RowCount > 0)
			{
				IList<CreditorRegistryDataSet.CreditorRegistryRow> list = table.OrderBy((CreditorRegistryDataSet.CreditorRegistryRow t) => t.Sequence).ToList();
				foreach (CreditorRegistryDataSet.CreditorRegistryRow item in list)
				{
					if (!item.IsColumn08Null())
					{
						if (!string.IsNullOrEmpty(result))
						{
							result += StringTable.aaT();
						}
						result += item.Sequence.ToString();
					}
				}
			}
			return result;
		}
	}
}
