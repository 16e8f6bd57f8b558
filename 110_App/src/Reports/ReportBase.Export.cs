/*
 * Builds a report's XML document, writes it out through a stream and raises progress and
 * completion events along the way. Export is the driver. It announces a count, has CreateDocument
 * assemble metadata, an optional parent marker, a key and one node per row of abjs, then runs a
 * fixed sequence of helper steps. Each step raises abjm, and abjn is raised in a finally block.
 * Subclasses hook in through WriteContent and FinalizeExport. The nested classes hold per-row
 * predicates and selectors over the data rows: a singleton with static Func slots, plus small
 * state holders whose copy constructors pass on only some of their fields.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using AmaCore;
using App.Appointments;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;
using Reporting;
using OBVEVO.Domain.ItemList;
using OBVEVO.Domain.Manager;
using OBVEVO.Domain.MassReport;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

namespace Reports
{
	public abstract partial class ReportBase
	{
		private Stream Export(Stream stream, ref string xml)
		{
			// The delegate is copied to a local before the null test, so an unsubscribe on another
			// thread between the test and the call cannot leave a null to invoke.
			ProgressHandler handler = this.generated;
			if (handler != null)
			{
				// ComputeKey's sum is reported before any document work starts. For example,
				// counts of 3, 1 and 5 arrive at subscribers as 9.
				handler(this, new IntValueEventArgs(this.ComputeKey()));
			}
			// The result is held in a local because the return has to come after the finally block
			// that raises abjn.
			Stream result;
			try
			{
				// CreateDocument raises one step event per entry row, and Export adds three more
				// below. With 4 rows, subscribers see 7 step events from one export.
				XmlDocument xmlDocument = this.CreateDocument();
				// In skeleton mode the freshly built document is also written to a file. The path
				// is built from fileName plus a suffix, and the file is overwritten (append is
				// false) using Encoding.Default. This happens before the stream transform.
				if (AppSettings2.Instance.SkeletonMode())
				{
					string text = DocumentExporter.BuildTypedFilePath(this.fileName, true, DocumentExporter.FileKind.Default) + StringTable.Cai();
					using (StreamWriter streamWriter = new StreamWriter(text, false, Encoding.Default))
					{
						xmlDocument.Save(streamWriter);
					}
				}
				ArrayList arrayList = new ArrayList();
				DocumentExporter.ExportPageHtml(this.RecordId, this.ImageSubfolder, arrayList);
				this.AppendItemsSection();
				this.RaiseStepCompleted();
				// The temporary file is created before the transform and deleted only after
				// TransformToStream returns. The transform runs between these two calls.
				string tempFile = this.CopyTemporaryFile();
				this.RaiseStepCompleted();
				// The returned stream replaces the caller's stream argument, and that replaced
				// value is what Export returns.
				stream = this.TransformToStream(stream, xmlDocument);
				this.RaiseStepCompleted();
				this.DeleteTemporaryFile(tempFile);
				// The ref parameter receives the document's InnerXml, read after the transform has
				// run.
				xml = xmlDocument.InnerXml;
				// FinalizeExport runs inside the try, so it is skipped if an earlier step throws.
				// The abjn event in the finally block is raised either way.
				this.FinalizeExport();
				result = stream;
			}
			finally
			{
				EventHandler closedHandler = this.abjn;
				if (closedHandler != null)
				{
					closedHandler(this, EventArgs.Empty);
				}
			}
			return result;
		}

		/// <summary>
		/// Pairs FinalizeExport with the abjn event, in the same order Export uses, for callers
		/// that finish a report without going through Export.
		/// </summary>
		protected void RaiseFinished()
		{
			this.FinalizeExport();
			EventHandler handler = this.abjn;
			if (handler != null)
			{
				handler(this, EventArgs.Empty);
			}
		}

		/// <summary>
		/// Sums three repository counts: procedures for abju, procedures for parentId and actions
		/// for abjx. The checked block makes an overflowing sum throw OverflowException instead of
		/// wrapping to a negative number.
		/// </summary>
		private int ComputeKey()
		{
			int result;
			checked
			{
				int procedureCount = ProcedureRepository.CountById(this.abju);
				int parentCount = ProcedureRepository.CountById(this.parentId);
				int actionCount = ActionRepository.CountActions(this.abjx);
				result = procedureCount + parentCount + actionCount;
			}
			return result;
		}

		/// <summary>
		/// Raised after each unit of work. Export and CreateDocument both call it, so a subscriber
		/// sees the entry rows and the export steps as one sequence.
		/// </summary>
		protected void RaiseStepCompleted()
		{
			EventHandler handler = this.abjm;
			if (handler != null)
			{
				handler(this, EventArgs.Empty);
			}
		}

		private XmlDocument BuildBaseDocument()
		{
			// The metadata document is seeded from the output folder and abju. The root element is
			// then looked up by name from the document's children.
			XmlDocument xmlDocument = DocumentExporter.CreateMetadataDocument(this.GetOutputFolder(), this.abju);
			XmlElement root = xmlDocument[StringTable.blv()];
			// Three child elements all carry the output folder. The first two wrap it in prefix
			// and suffix strings and the third stores it as is. GetOutputFolder is called again
			// for each one.
			XmlHelper.AppendElement(xmlDocument, root, StringTable.CaJ(), StringTable.bzq() + this.GetOutputFolder() + StringTable.bzQ(), false);
			XmlHelper.AppendElement(xmlDocument, root, StringTable.Caj(), StringTable.CaK() + this.GetOutputFolder() + StringTable.Cak(), false);
			XmlHelper.AppendElement(xmlDocument, root, StringTable.CaL(), this.GetOutputFolder(), false);
			return xmlDocument;
		}

		/// <summary>
		/// Empty hook. Export calls it after the transform, and RaiseFinished calls it before abjn.
		/// </summary>
		protected virtual void FinalizeExport()
		{
		}

		public virtual XmlDocument CreateDocument()
		{
			XmlDocument xmlDocument = this.BuildBaseDocument();
			// The document is passed by ref, so GetDocumentRoot may replace it. Everything below
			// works on whatever instance comes back.
			XmlNode root = DocumentExporter.GetDocumentRoot(ref xmlDocument);
			// The parent marker element is written only when parentId is set. Guid.Empty means
			// there is no parent.
			if (this.parentId != Guid.Empty)
			{
				XmlHelper.AppendElement(xmlDocument, (XmlElement)root, StringTable.Cal(), StringTable.CaM(), false);
			}
			XmlNodeBuilder builder;
			// Only the builder is chosen here. One of the two XmlHelper factories is used for
			// every entry node in this call.
			if (this.RequiresSignature())
			{
				builder = new XmlNodeBuilder(XmlHelper.CreateSafeEntryElement);
			}
			else
			{
				builder = new XmlNodeBuilder(XmlHelper.CreateEntryElement);
			}
			// The Guid abju is reduced to a long by CommonHelpers.GuidToLong and stored as its
			// decimal text.
			long key = CommonHelpers.GuidToLong(this.abju);
			XmlHelper.AppendElement(xmlDocument, (XmlElement)root, StringTable.Cam(), key.ToString(), true);
			// Synchronize is called with abju only when abjs is null. When abjs is already set, it
			// is enumerated as it stands.
			if (this.abjs == null)
			{
				this.Synchronize(this.abju);
			}
			using (IEnumerator<InternalDataSet.FlagRow2> enumerator = this.abjs.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					InternalDataSet.FlagRow2 entry = enumerator.Current;
					// The builder takes the document by ref. Each node it returns is appended to
					// root in enumeration order, followed by one step event.
					root.AppendChild(builder(ref xmlDocument, entry));
					this.RaiseStepCompleted();
				}
			}
			// Subclass content is written after all entry nodes, so it appears after them under
			// root.
			this.WriteContent(xmlDocument, (XmlElement)root);
			return xmlDocument;
		}

		/// <summary>
		/// Empty hook for subclasses to add their own elements under root once the entries are in
		/// place.
		/// </summary>
		protected virtual void WriteContent(XmlDocument document, XmlElement root)
		{
		}

		/// <summary>
		/// The added, removed and updated notifications all send the same text: record.b joined to
		/// record.C with a separator string. A subscriber cannot tell the three kinds apart from
		/// the message alone.
		/// </summary>
		protected virtual void NotifyAdded(Guid id, InternalDataSet.FlagTable table, SourceDataSet.SourceRecord record)
		{
			StatusHandler handler = this.abjo;
			if (handler != null)
			{
				handler(this, new TextValueEventArgs(record.b + StringTable.BJ() + record.C));
			}
		}

		protected virtual void NotifyRemoved(Guid id, InternalDataSet.FlagTable table, SourceDataSet.SourceRecord record)
		{
			StatusHandler handler = this.abjo;
			if (handler != null)
			{
				handler(this, new TextValueEventArgs(record.b + StringTable.BJ() + record.C));
			}
		}

		protected virtual void NotifyUpdated(Guid id, InternalDataSet.FlagTable table, SourceDataSet.SourceRecord record)
		{
			StatusHandler handler = this.abjo;
			if (handler != null)
			{
				handler(this, new TextValueEventArgs(record.b + StringTable.BJ() + record.C));
			}
		}

		/// <summary>
		/// Holds a name, an account row and an account entry for the three match methods. The copy
		/// constructor copies all three fields, and a null source leaves them at their defaults.
		/// </summary>
		internal sealed class AccountFilterState
		{
			public AccountFilterState(AccountFilterState source)
			{
				if (source != null)
				{
					this.Name = source.Name;
					this.Account = source.Account;
					this.Entry = source.Entry;
				}
			}

			[SpecialName]
			internal bool MatchesName(AccountDataSet.AccountRow row)
			{
				// Operators.CompareString with textCompare false is a binary comparison and treats
				// null like an empty string. An Email of null therefore matches a Name of "".
				return Operators.CompareString(row.Email, this.Name, false) == 0;
			}

			[SpecialName]
			internal bool MatchesKey(InternalDataSet.InternalDataRow row)
			{
				// Account must be assigned before this is used. The row matches when its ProductId
				// equals that account's AccountId.
				return row.ProductId == this.Account.AccountId;
			}

			[SpecialName]
			internal bool MatchesDebtor(AccountItem item)
			{
				return item.DebtorAccountId == this.Entry.A;
			}

			public string Name;

			public AccountDataSet.AccountRow Account;

			public AccountSet.AccountEntry Entry;
		}

		[Serializable]
		internal sealed class DelegateCache
		{
			public DelegateCache()
			{
			}

			static DelegateCache()
			{
				ReportBase.DelegateCache.Instance = new ReportBase.DelegateCache();
			}

			[SpecialName]
			internal double ParseBalance(AccountItem item)
			{
				// A separator string is swapped for another before parsing with the current
				// culture. Text that still does not parse throws FormatException.
				return double.Parse(item.Balance.Replace(StringTable.BJ(), StringTable.Pf()));
			}

			[SpecialName]
			internal double GetAmount(DebtAccount.ItemListRow row)
			{
				return row.K;
			}

			[SpecialName]
			internal bool HasDateSold(ItemListSoldInfo info)
			{
				// DateTime.MinValue is the sentinel for "no sale date". HasDateSold and IsUnsold
				// are exact opposites on it.
				return !info.DateSold.Equals(DateTime.MinValue);
			}

			[SpecialName]
			internal string GetItemName(ItemListSoldInfo info)
			{
				return info.NameItem;
			}

			[SpecialName]
			internal DateTime GetDateSold(ItemListSoldInfo info)
			{
				return info.DateSold;
			}

			[SpecialName]
			internal bool IsUnsold(ItemListSoldInfo info)
			{
				return info.DateSold.Equals(DateTime.MinValue);
			}

			[SpecialName]
			internal DateTime GetRecordDate(AccountDataSet.TransactionRow row)
			{
				return row.I;
			}

			[SpecialName]
			internal Guid GetId(ItemGroup.AssetCategoryRow row)
			{
				return row.A;
			}

			[SpecialName]
			internal Guid GetKey(ItemGroup.AssetCategoryRow row)
			{
				return row.A;
			}

			[SpecialName]
			internal bool TitleMatches(PersonalPropertyGroup group)
			{
				return Operators.CompareString(group.Title, StringTable.atJ(), false) == 0;
			}

			/// <summary>
			/// The typed row's null check on column 53 decides the state. IsActive and IsInactive
			/// are complements.
			/// </summary>
			[SpecialName]
			internal bool IsActive(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.IsColumn53Null();
			}

			[SpecialName]
			internal bool IsInactive(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return !row.IsColumn53Null();
			}

			[SpecialName]
			internal Guid GetObjectId(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.ContactId;
			}

			[SpecialName]
			internal Guid GetOwnerId(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.ContactId;
			}

			[SpecialName]
			internal Guid GetParentId(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.ContactId;
			}

			[SpecialName]
			internal bool IsPendingDue(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				// The row needs a non-null reference and an EndDate at or before
				// ReportBase.TimeSource.A(). An equal date counts as due.
				return !row.IsReferenceNull() && DateTime.Compare(row.EndDate, ReportBase.TimeSource.A()) <= 0;
			}

			[SpecialName]
			internal Guid GetTargetId(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.ContactId;
			}

			/// <summary>
			/// Unlike IsPendingDue, this does not check the reference column. Only the date
			/// comparison decides.
			/// </summary>
			[SpecialName]
			internal bool IsDueOrPast(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return DateTime.Compare(row.EndDate, ReportBase.TimeSource.A()) <= 0;
			}

			[SpecialName]
			internal DateTime GetDueDate(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.EndDate;
			}

			[SpecialName]
			internal decimal AddAmount(decimal total, CreditorRegistryDataSet.CreditorRow2 row)
			{
				// Accumulator step for a running decimal total. decimal.Add throws
				// OverflowException if the sum leaves the decimal range instead of losing
				// precision.
				return decimal.Add(total, row.Amount);
			}

			[SpecialName]
			internal decimal GetAmountE(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.Fee2;
			}

			[SpecialName]
			internal bool IsExpired(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return DateTime.Compare(row.EndDate, ReportBase.TimeSource.A()) <= 0;
			}

			[SpecialName]
			internal DateTime GetExpiryDate(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.EndDate;
			}

			[SpecialName]
			internal decimal AddDetailAmount(decimal total, CreditorRegistryDataSet.CreditorRow2 row)
			{
				return decimal.Add(total, row.Amount);
			}

			[SpecialName]
			internal decimal GetDetailAmount(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.Fee2;
			}

			[SpecialName]
			internal decimal AddTaxAmount(decimal total, CreditorRegistryDataSet.CreditorRow2 row)
			{
				return decimal.Add(total, row.Amount);
			}

			[SpecialName]
			internal long GetSequence(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.Count;
			}

			[SpecialName]
			internal DateTime GetCreatedDate(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.EndDate;
			}

			[SpecialName]
			internal long GetSequenceNumber(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.Count;
			}

			[SpecialName]
			internal DateTime GetInsuranceEndDate(DataInsurance insurance)
			{
				return insurance.EndDate;
			}

			[SpecialName]
			internal DateTime GetInsuranceStartDate(DataInsurance insurance)
			{
				return insurance.StartDate;
			}

			[SpecialName]
			internal bool HasMissingInsuranceDates(DataInsurance insurance)
			{
				// The non-short-circuit | evaluates both comparisons. The result is true if either
				// date is DateTime.MinValue: a set start with an unset end gives true, and both
				// set gives false.
				return DateTime.Compare(insurance.EndDate, DateTime.MinValue) == 0 | DateTime.Compare(insurance.StartDate, DateTime.MinValue) == 0;
			}

			[SpecialName]
			internal bool IsNotValid(InternalDataSet.InternalDataRow row)
			{
				// True when Notes is not null, so any row that carries notes passes.
				return !row.IsNotesNull();
			}

			[SpecialName]
			internal bool IsStatusOne(AccountSet.AccountEntry entry)
			{
				// IsStatusOne, IsStatusTwo and IsStatusThree compare entry.I with 1, 2 and 3 as
				// long values. Any other value fails all three.
				return entry.I == 1L;
			}

			[SpecialName]
			internal bool IsStatusTwo(AccountSet.AccountEntry entry)
			{
				return entry.I == 2L;
			}

			[SpecialName]
			internal bool IsStatusThree(AccountSet.AccountEntry entry)
			{
				return entry.I == 3L;
			}

			[SpecialName]
			internal DateTime GetStartDate(ReportRow row)
			{
				return row.F();
			}

			[SpecialName]
			internal Guid GetGroupKey(ReportRow row)
			{
				return row.a();
			}

			[SpecialName]
			internal DateTime GetCloseDate(ReportRow row)
			{
				return row.F();
			}

			[SpecialName]
			internal bool IsKindFirst(ReportRow row)
			{
				// The seven IsKind methods each test row.b() against one ProcessStage value, so at
				// most one of them is true for a given row.
				return row.b() == RecordHelper.ProcessStage.First;
			}

			[SpecialName]
			internal bool IsKindSecond(ReportRow row)
			{
				return row.b() == RecordHelper.ProcessStage.Second;
			}

			[SpecialName]
			internal bool IsKindThird(ReportRow row)
			{
				return row.b() == RecordHelper.ProcessStage.Third;
			}

			[SpecialName]
			internal bool IsKindFourth(ReportRow row)
			{
				return row.b() == RecordHelper.ProcessStage.Fourth;
			}

			[SpecialName]
			internal bool IsKindFifth(ReportRow row)
			{
				return row.b() == RecordHelper.ProcessStage.Fifth;
			}

			[SpecialName]
			internal bool IsKindSixth(ReportRow row)
			{
				return row.b() == RecordHelper.ProcessStage.Sixth;
			}

			[SpecialName]
			internal bool IsKindSeventh(ReportRow row)
			{
				return row.b() == RecordHelper.ProcessStage.Seventh;
			}

			[SpecialName]
			internal string GetLabel(ReportRow row)
			{
				return row.C();
			}

			[SpecialName]
			internal DateTime GetEventDate(ReportRow row)
			{
				return row.F();
			}

			[SpecialName]
			internal DateTime GetOrderDate(InternalDataSet.FlagRow row)
			{
				return row.CreatedDate;
			}

			[SpecialName]
			internal bool IsStateOne(ProcedureDataSet.ProcedureRow row)
			{
				return row.E == 1L;
			}

			[SpecialName]
			internal bool IsStateTwo(ProcedureDataSet.ProcedureRow row)
			{
				return row.E == 2L;
			}

			[SpecialName]
			internal bool IsStateFour(ProcedureDataSet.ProcedureRow row)
			{
				return row.E == 4L;
			}

			[SpecialName]
			internal string GetRowName(DataRow row)
			{
				return ((CreditorRegistryDataSet.CreditorRow)row).Status;
			}

			[SpecialName]
			internal bool IsCompleted(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				// Column 45 being null makes IsCompleted and IsClosed true. IsIncomplete, IsOpen,
				// IsUnfinished and IsUnresolved are its negation.
				return row.IsColumn45Null();
			}

			[SpecialName]
			internal bool IsIncomplete(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return !row.IsColumn45Null();
			}

			[SpecialName]
			internal bool IsOpen(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return !row.IsColumn45Null();
			}

			[SpecialName]
			internal bool IsClosed(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.IsColumn45Null();
			}

			[SpecialName]
			internal decimal GetTotal(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.Fee2;
			}

			[SpecialName]
			internal bool IsUnfinished(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return !row.IsColumn45Null();
			}

			[SpecialName]
			internal bool IsUnresolved(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return !row.IsColumn45Null();
			}

			[SpecialName]
			internal string GetCode(AccountSet.AccountEntry entry)
			{
				return entry.c;
			}

			[SpecialName]
			internal bool IsFlagged(ItemCollection2.CreditorMeetingRow row)
			{
				return row.b;
			}

			[SpecialName]
			internal bool IsMarked(ItemCollection2.CreditorMeetingRow row)
			{
				return row.b;
			}

			[SpecialName]
			internal bool IsDefaultName(ItemCollection2.CreditorMeetingRow row)
			{
				// Requires row.ae() to be false and K to equal a fixed string exactly, with a
				// binary comparison. The four name methods share this test.
				return !row.ae() && Operators.CompareString(row.K, StringTable.bzi(), false) == 0;
			}

			[SpecialName]
			internal bool IsLocked(ItemCollection2.CreditorMeetingRow row)
			{
				return row.b;
			}

			[SpecialName]
			internal bool IsStandardName(ItemCollection2.CreditorMeetingRow row)
			{
				return !row.ae() && Operators.CompareString(row.K, StringTable.bzi(), false) == 0;
			}

			[SpecialName]
			internal bool IsReserved(ItemCollection2.CreditorMeetingRow row)
			{
				return row.b;
			}

			[SpecialName]
			internal bool IsGenericName(ItemCollection2.CreditorMeetingRow row)
			{
				return !row.ae() && Operators.CompareString(row.K, StringTable.bzi(), false) == 0;
			}

			[SpecialName]
			internal bool IsSystem(ItemCollection2.CreditorMeetingRow row)
			{
				return row.b;
			}

			[SpecialName]
			internal bool IsBuiltIn(ItemCollection2.CreditorMeetingRow row)
			{
				return !row.ae() && Operators.CompareString(row.K, StringTable.bzi(), false) == 0;
			}

			[SpecialName]
			internal DateTime GetDateStart(InternalDataSet.FlagRow row)
			{
				return row.CreatedDate;
			}

			[SpecialName]
			internal DateTime GetDateEnd(InternalDataSet.FlagRow row)
			{
				return row.CreatedDate;
			}

			[SpecialName]
			internal DateTime GetDueDateN(InternalDataSet.InternalDataRow row)
			{
				return row.UpdatedAt;
			}

			[SpecialName]
			internal bool IsEligibleForRenewal(InternalDataSet.InternalDataRow row)
			{
				// Needs IsActive and IsArchived, then a flag that depends on Count. Count 1 needs
				// IsReadOnly, and 2 or 3 need IsLocked. Count 2 with IsLocked gives true, while
				// Count 4 gives false whatever the flags.
				return row.IsActive && row.IsArchived && ((row.Count == 1 && row.IsReadOnly) || (row.Count == 2 && row.IsLocked) || (row.Count == 3 && row.IsLocked));
			}

			[SpecialName]
			internal Guid GetElementId(AccountDataSet.AccountRow row)
			{
				return row.AccountId;
			}

			[SpecialName]
			internal int GetSortIndex(AccountDataSet.AccountRow row)
			{
				// When row.k() is true the key is -1, which puts that row ahead of every
				// non-negative d in an ascending sort.
				return row.k() ? -1 : row.d;
			}

			[SpecialName]
			internal bool IsEnabled(InternalDataSet.InternalDataRow row)
			{
				return row.IsActive && row.IsArchived;
			}

			[SpecialName]
			internal DateTime GetEffectiveEndDate(InternalDataSet.InternalDataRow row)
			{
				// A null UpdatedAt maps to DateTime.MaxValue, so an open row compares as later
				// than any real date. The null test comes first because reading a null typed
				// column throws.
				return row.IsUpdatedAtNull() ? DateTime.MaxValue : row.UpdatedAt;
			}

			[SpecialName]
			internal bool IsVisible(InternalDataSet.InternalDataRow row)
			{
				return row.IsActive && row.IsArchived;
			}

			[SpecialName]
			internal long GetMaxCount(InternalDataSet.InternalDataRow row)
			{
				// A negative Bytes value is replaced by 32767. For example, -1 gives 32767, while
				// 0 and 500 pass through unchanged.
				return (row.Bytes >= 0L) ? row.Bytes : 32767L;
			}

			[SpecialName]
			internal DateTime GetEffectiveDeadline(InternalDataSet.InternalDataRow row)
			{
				return row.IsUpdatedAtNull() ? DateTime.MaxValue : row.UpdatedAt;
			}

			[SpecialName]
			internal bool IsAvailable(InternalDataSet.InternalDataRow row)
			{
				return row.IsActive && row.IsArchived;
			}

			[SpecialName]
			internal string GetLabelText(InternalDataSet.InternalDataRow row)
			{
				return row.Description;
			}

			[SpecialName]
			internal DateTime GetEffectiveLimit(InternalDataSet.InternalDataRow row)
			{
				return row.IsUpdatedAtNull() ? DateTime.MaxValue : row.UpdatedAt;
			}

			[SpecialName]
			internal DateTime GetPostedDate(InternalDataSet.FlagRow row)
			{
				return row.CreatedDate;
			}

			[SpecialName]
			internal int GetAttachmentNumber(Attachment attachment)
			{
				return attachment.NumberInList;
			}

			/// <summary>
			/// Assigned once in the static constructor. Code that needs a method group target from
			/// this class uses this instance.
			/// </summary>
			public static readonly ReportBase.DelegateCache Instance;

			/// <summary>
			/// Static slots for delegates built from the methods above. They stay null until
			/// assigned.
			/// </summary>
			public static Func<AccountItem, double> BalanceSelector;

			public static Func<DebtAccount.ItemListRow, double> AmountSelector;

			public static Func<ItemListSoldInfo, bool> SoldPredicate;

			public static Func<ItemListSoldInfo, string> ItemNameSelector;

			public static Func<ItemListSoldInfo, DateTime> DateSoldSelector;

			public static Func<ItemListSoldInfo, bool> HasSoldDatePredicate;

			public static Func<AccountDataSet.TransactionRow, DateTime> RecordDateSelector;

			public static Func<ItemGroup.AssetCategoryRow, Guid> IdSelector;

			public static Func<ItemGroup.AssetCategoryRow, Guid> KeySelector;

			public static Func<PersonalPropertyGroup, bool> TitlePredicate;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> ActivePredicate;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> InactivePredicate;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, Guid> ObjectIdSelector;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, Guid> OwnerIdSelector;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, Guid> ParentIdSelector;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> PendingDuePredicate;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, Guid> TargetIdSelector;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> DueOrPastPredicate;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, DateTime> DueDateSelector;

			public static Func<decimal, CreditorRegistryDataSet.CreditorRow2, decimal> AmountAccumulator;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, decimal> AmountESelector;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> ClosedPredicate;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, DateTime> ExpiryDateSelector;

			public static Func<decimal, CreditorRegistryDataSet.CreditorRow2, decimal> DetailAmountAccumulator;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, decimal> DetailAmountSelector;

			public static Func<decimal, CreditorRegistryDataSet.CreditorRow2, decimal> TaxAmountAccumulator;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, long> SequenceSelector;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, DateTime> CreatedDateSelector;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, long> SequenceNumberSelector;

			public static Func<DataInsurance, DateTime> InsuranceEndSelector;

			public static Func<DataInsurance, DateTime> InsuranceStartSelector;

			public static Func<DataInsurance, bool> MissingInsuranceDatesPredicate;

			public static Func<InternalDataSet.InternalDataRow, bool> NotValidPredicate;

			public static Func<AccountSet.AccountEntry, bool> StatusOnePredicate;

			public static Func<AccountSet.AccountEntry, bool> StatusTwoPredicate;

			public static Func<AccountSet.AccountEntry, bool> StatusThreePredicate;

			public static Func<ReportRow, DateTime> StartDateSelector;

			public static Func<ReportRow, Guid> GroupKeySelector;

			public static Func<ReportRow, DateTime> CloseDateSelector;

			public static Func<ReportRow, bool> KindFirstPredicate;

			public static Func<ReportRow, bool> KindSecondPredicate;

			public static Func<ReportRow, bool> KindThirdPredicate;

			public static Func<ReportRow, bool> KindFourthPredicate;

			public static Func<ReportRow, bool> KindFifthPredicate;

			public static Func<ReportRow, bool> KindSixthPredicate;

			public static Func<ReportRow, bool> KindSeventhPredicate;

			public static Func<ReportRow, string> LabelSelector;

			public static Func<ReportRow, DateTime> EventDateSelector;

			public static Func<InternalDataSet.FlagRow, DateTime> OrderDateSelector;

			public static Func<ProcedureDataSet.ProcedureRow, bool> StateOnePredicate;

			public static Func<ProcedureDataSet.ProcedureRow, bool> StateTwoPredicate;

			public static Func<ProcedureDataSet.ProcedureRow, bool> StateFourPredicate;

			public static Func<DataRow, string> RowNameSelector;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> CompletedPredicate;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> IncompletePredicate;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> OpenPredicate;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> ClosedStatePredicate;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, decimal> TotalSelector;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> UnfinishedPredicate;

			public static Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> UnresolvedPredicate;

			public static Func<AccountSet.AccountEntry, string> CodeSelector;

			public static Func<ItemCollection2.CreditorMeetingRow, bool> FlaggedPredicate;

			public static Func<ItemCollection2.CreditorMeetingRow, bool> MarkedPredicate;

			public static Func<ItemCollection2.CreditorMeetingRow, bool> NameMatchPredicate;

			public static Func<ItemCollection2.CreditorMeetingRow, bool> SystemPredicate;

			public static Func<ItemCollection2.CreditorMeetingRow, bool> BuiltInPredicate;

			public static Func<ItemCollection2.CreditorMeetingRow, bool> DefaultNamePredicate;

			public static Func<ItemCollection2.CreditorMeetingRow, bool> ReservedPredicate;

			public static Func<ItemCollection2.CreditorMeetingRow, bool> GenericNamePredicate;

			public static Func<ItemCollection2.CreditorMeetingRow, bool> LockedPredicate;

			public static Func<InternalDataSet.FlagRow, DateTime> DateStartSelector;

			public static Func<InternalDataSet.FlagRow, DateTime> DateEndSelector;

			public static Func<InternalDataSet.InternalDataRow, DateTime> ValidFromSelector;

			public static Func<InternalDataSet.InternalDataRow, bool> EligiblePredicate;

			public static Func<AccountDataSet.AccountRow, Guid> RecordIdSelector;

			public static Func<AccountDataSet.AccountRow, int> SortIndexSelector;

			public static Func<InternalDataSet.InternalDataRow, bool> EnabledPredicate;

			public static Func<InternalDataSet.InternalDataRow, DateTime> EffectiveEndSelector;

			public static Func<InternalDataSet.InternalDataRow, bool> VisiblePredicate;

			public static Func<InternalDataSet.InternalDataRow, long> MaxCountSelector;

			public static Func<InternalDataSet.InternalDataRow, DateTime> EffectiveDeadlineSelector;

			public static Func<InternalDataSet.InternalDataRow, bool> AvailablePredicate;

			public static Func<InternalDataSet.InternalDataRow, string> LabelTextSelector;

			public static Func<InternalDataSet.InternalDataRow, DateTime> EffectiveLimitSelector;

			public static Func<InternalDataSet.FlagRow, DateTime> PostedDateSelector;

			public static Func<Attachment, int> AttachmentNumberSelector;
		}

		/// <summary>
		/// Holds a list of Guids. The copy constructor shares the same List reference rather than
		/// copying it, so later changes to the list are seen by both instances.
		/// </summary>
		internal sealed class GuidOwnerFilter
		{
			public GuidOwnerFilter(GuidOwnerFilter source)
			{
				if (source != null)
				{
					this.Ids = source.Ids;
				}
			}

			[SpecialName]
			internal bool ContainsOwner(DebtAccount.ItemListRow row)
			{
				// List.Contains is a linear scan, so each call costs time proportional to the
				// number of ids.
				return this.Ids.Contains(row.B);
			}

			public List<Guid> Ids;
		}

		/// <summary>
		/// Same test as GuidOwnerFilter. The copy constructor shares Ids but leaves Filter null.
		/// </summary>
		internal sealed class GuidSelection
		{
			public GuidSelection(GuidSelection source)
			{
				if (source != null)
				{
					this.Ids = source.Ids;
				}
			}

			[SpecialName]
			internal bool ContainsSelection(DebtAccount.ItemListRow row)
			{
				return this.Ids.Contains(row.B);
			}

			public List<Guid> Ids;

			public Func<DebtAccount.ItemListRow, bool> Filter;
		}

		internal sealed class GroupFilter
		{
			public GroupFilter(GroupFilter source)
			{
				if (source != null)
				{
					this.Group = source.Group;
				}
			}

			[SpecialName]
			internal bool BelongsToGroup(PersonalPropertyItem item)
			{
				// Group must be set before this is used. Items match when their GroupId equals the
				// group's.
				return item.GroupId == this.Group.GroupId;
			}

			public PersonalPropertyGroup Group;
		}

		internal sealed class EntityFilter
		{
			public EntityFilter(EntityFilter source)
			{
				if (source != null)
				{
					this.Item = source.Item;
				}
			}

			[SpecialName]
			internal bool MatchesRecord(AccountDataSet.TransactionRow row)
			{
				// Matches transaction rows whose TransactionId equals the registry row's OwnerId.
				// Item must be assigned first.
				return row.TransactionId == this.Item.OwnerId;
			}

			public CreditorRegistryDataSet.CreditorRegistryRow Item;
		}

		/// <summary>
		/// Holds three title patterns used to sort registry rows. The copy constructor copies all
		/// three.
		/// </summary>
		internal sealed class DateRangeClosure
		{
			public DateRangeClosure(DateRangeClosure source)
			{
				if (source != null)
				{
					this.FirstPattern = source.FirstPattern;
					this.SecondPattern = source.SecondPattern;
					this.ThirdPattern = source.ThirdPattern;
				}
			}

			[SpecialName]
			internal bool MatchesFirstPattern(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				// The cheap column checks run first. The regex is tried only on active rows with a
				// reference and StatusCode 11, and it matches Title2 case-insensitively. A title
				// that matches several patterns passes each of those methods.
				return row.IsActive && !row.IsReferenceNull() && row.StatusCode == 11 && Regex.IsMatch(row.Title2, this.FirstPattern, RegexOptions.IgnoreCase);
			}

			[SpecialName]
			internal bool MatchesSecondPattern(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.IsActive && !row.IsReferenceNull() && row.StatusCode == 11 && Regex.IsMatch(row.Title2, this.SecondPattern, RegexOptions.IgnoreCase);
			}

			[SpecialName]
			internal bool MatchesThirdPattern(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.IsActive && !row.IsReferenceNull() && row.StatusCode == 11 && Regex.IsMatch(row.Title2, this.ThirdPattern, RegexOptions.IgnoreCase);
			}

			[SpecialName]
			internal bool IsUnmatchedOverdue(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				// True when a due or past row with a reference is either status 11 matching none
				// of the three patterns, or any status above 11. For status 12 the first clause
				// short-circuits, so no regex runs. IsActive is not tested here.
				return ((row.StatusCode == 11 && !Regex.IsMatch(row.Title2, this.FirstPattern, RegexOptions.IgnoreCase) && !Regex.IsMatch(row.Title2, this.SecondPattern, RegexOptions.IgnoreCase) && !Regex.IsMatch(row.Title2, this.ThirdPattern, RegexOptions.IgnoreCase)) || row.StatusCode > 11) && !row.IsReferenceNull() && DateTime.Compare(row.EndDate, ReportBase.TimeSource.A()) <= 0;
			}

			public string FirstPattern;

			public string SecondPattern;

			public string ThirdPattern;
		}

		/// <summary>
		/// Pairs a registry row with an AccountContext. The copy constructor copies only Item, so
		/// Context must be assigned separately.
		/// </summary>
		internal sealed class ItemClosure
		{
			public ItemClosure(ItemClosure source)
			{
				if (source != null)
				{
					this.Item = source.Item;
				}
			}

			public CreditorRegistryDataSet.CreditorRegistryRow Item;

			public AccountContext Context;
		}

		/// <summary>
		/// Holds a manager procedure row and the report that owns it. The copy constructor copies
		/// Record only.
		/// </summary>
		internal sealed class AccountContext
		{
			public AccountContext(AccountContext source)
			{
				if (source != null)
				{
					this.Record = source.Record;
				}
			}

			public ManagerProcedureDataSet.ManagerProcedureRow Record;

			public ReportBase Report;
		}

		internal sealed class ItemEqualityFilter
		{
			public ItemEqualityFilter(ItemEqualityFilter source)
			{
				if (source != null)
				{
					this.Name = source.Name;
				}
			}

			[SpecialName]
			internal bool MatchesItemTitle(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				// Closure, its Item and its Context with Report must all be set. A row matches
				// when it is active with a reference, has the same StatusCode and Title2 as
				// Closure.Item, and the report's decision label for Record and this row equals
				// Name.
				return row.IsActive && !row.IsReferenceNull() && row.StatusCode == this.Closure.Item.StatusCode && Operators.CompareString(row.Title2, this.Closure.Item.Title2, false) == 0 && Operators.CompareString(this.Closure.Context.Report.GetDecisionLabel(this.Closure.Context.Record, row), this.Name, false) == 0;
			}

			public string Name;

			public ItemClosure Closure;
		}

		internal sealed class GroupClosure
		{
			public GroupClosure(GroupClosure source)
			{
				if (source != null)
				{
					this.Header = source.Header;
				}
			}

			[SpecialName]
			internal bool MatchesHeader(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				// Binary comparison of Address against Header, treating null and "" as equal.
				// TextFilter applies the same test with Text.
				return Operators.CompareString(row.Address, this.Header, false) == 0;
			}

			public string Header;
		}

		internal sealed class NotSameFilter
		{
			public NotSameFilter(NotSameFilter source)
			{
				if (source != null)
				{
					this.Item = source.Item;
				}
			}

			[SpecialName]
			internal bool IsNotSame(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				// DataRow does not override Equals, so this compares references. A different row
				// object holding identical values still counts as not the same.
				return !row.Equals(this.Item);
			}

			public CreditorRegistryDataSet.CreditorRegistryRow Item;
		}

		internal sealed class TextFilter
		{
			public TextFilter(TextFilter source)
			{
				if (source != null)
				{
					this.Text = source.Text;
				}
			}

			[SpecialName]
			internal bool MatchesText(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				// Binary comparison in which a null Address matches an empty Text.
				return Operators.CompareString(row.Address, this.Text, false) == 0;
			}

			public string Text;
		}

		internal sealed partial class ExpiryStatusFilter
		{
			/// <summary>
			/// Copies ExpectedStatus only. Predicate stays null on the new instance until it is
			/// assigned.
			/// </summary>
			public ExpiryStatusFilter(ExpiryStatusFilter source)
			{
				if (source != null)
				{
					this.ExpectedStatus = source.ExpectedStatus;
				}
			}

			public StatusCode ExpectedStatus;

			public Func<CreditorRegistryDataSet.CreditorRegistryRow, bool> Predicate;
		}
	}
}
