/*
 * Small sealed helper classes for ReportBase, each holding comparison values in public fields and
 * exposing instance methods shaped as predicates over typed rows, deals, insurances and meeting
 * entries. A caller creates an instance, assigns its fields, then hands a method on as a filter.
 * Copy constructors copy only the fields they list, so fields such as DateBound, Owner and the
 * Func fields must be assigned again on a copy. The two initiator builders turn a MeetingInitiator
 * into a name in the genitive case, reading manager and procedure rows through Owner.
 */
using System;
using System.Linq;
using System.Xml;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using PersonalPropertyReports;
using OBVEVO.Domain.CreditorMeetings.Initiator;
using OBVEVO.Domain.Deals;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Manager;

namespace Reports
{
	public abstract partial class ReportBase
	{
		internal sealed partial class ExpiryStatusFilter
		{
			/// <summary>
			/// True only for an active row whose StatusCode equals ExpectedStatus and whose EndDate
			/// is not later than TimeSource.A(). An EndDate equal to that value still matches.
			/// </summary>
			internal bool MatchesActiveUntilNow(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.IsActive && row.StatusCode == (int)ExpectedStatus && DateTime.Compare(row.EndDate, TimeSource.A()) <= 0;
			}
		}

		internal sealed class DateOrderState
		{
			public global::Reporting.StatusCode ExpectedStatus;

			public DateOrderState(DateOrderState other)
			{
				if (other != null)
				{
					ExpectedStatus = other.ExpectedStatus;
				}
			}

			/// <summary>
			/// This uses the same status test as IsStatusIncluded with the Reference check
			/// inverted, so at most one of the two returns true for a row. A row with another
			/// StatusCode fails both.
			/// </summary>
			internal bool IsStatusExcluded(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.StatusCode == (int)ExpectedStatus && !row.IsReferenceNull();
			}

			internal bool IsStatusIncluded(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.StatusCode == (int)ExpectedStatus && row.IsReferenceNull();
			}
		}

		internal sealed class DataInsuranceDateFilter
		{
			public DateTime StartBound;
			/// <summary>
			/// Not copied by the copy constructor. It must be assigned before OverlapsPeriod runs,
			/// because that method reads DateBound.ReferenceDate on every call.
			/// </summary>
			public DateBoundHolder DateBound;

			public DataInsuranceDateFilter(DataInsuranceDateFilter other)
			{
				if (other != null)
				{
					StartBound = other.StartBound;
				}
			}

			/// <summary>
			/// The non-short-circuit &amp; evaluates both comparisons, so DateBound is read even
			/// when the start test fails. Example: StartBound at day 10 and ReferenceDate at day 20
			/// match an insurance running from day 5 to day 25, but not one starting on day 11 or
			/// ending on day 19.
			/// </summary>
			internal bool OverlapsPeriod(DataInsurance insurance)
			{
				return DateTime.Compare(insurance.StartDate, StartBound) <= 0 & DateTime.Compare(insurance.EndDate, DateBound.ReferenceDate) >= 0;
			}
		}

		internal sealed class DateBoundHolder
		{
			public DateTime ReferenceDate;

			public DateBoundHolder(DateBoundHolder other)
			{
				if (other != null)
				{
					ReferenceDate = other.ReferenceDate;
				}
			}
		}

		internal sealed class ContractDateRangeFilter
		{
			/// <summary>
			/// Each IsOutsideContractDateRange call overwrites this field through TryParse. It then
			/// holds that deal's parsed date, or DateTime.MinValue when parsing failed.
			/// </summary>
			public DateTime ParsedContractDate;
			public DateTime UpperBound;
			public DateTime LowerBound;
			public Func<Сделки, bool> OutsideRangePredicate;

			public ContractDateRangeFilter(ContractDateRangeFilter other)
			{
				if (other != null)
				{
					ParsedContractDate = other.ParsedContractDate;
					UpperBound = other.UpperBound;
					LowerBound = other.LowerBound;
				}
			}

			/// <summary>
			/// The date text is parsed with DateTime.TryParse under the current culture, and text
			/// that cannot be parsed counts as outside the range. Example: with LowerBound at day 1
			/// and UpperBound at day 31, day 15 gives false and day 40 gives true.
			/// </summary>
			internal bool IsOutsideContractDateRange(Сделки deal)
			{
				if (!DateTime.TryParse(deal.Договор.Дата, out ParsedContractDate))
				{
					return true;
				}
				// UpperBound is a DateTime value type, so the IsNothing check is always false here
				// and the expression does not depend on it. Both bounds are exclusive: a date
				// equal to LowerBound or UpperBound gives true.
				return !Information.IsNothing(UpperBound)
					&& (DateTime.Compare(ParsedContractDate, LowerBound) <= 0
					|| DateTime.Compare(ParsedContractDate, UpperBound) >= 0);
			}
		}

		internal sealed class CreditorFilter
		{
			/// <summary>
			/// Its Notes, OrderId, ProductId and Token are the keys for the three match methods, so
			/// it must be set before any of them is called.
			/// </summary>
			public InternalDataSet.InternalDataRow Reference;

			public CreditorFilter(CreditorFilter other)
			{
				if (other != null)
				{
					Reference = other.Reference;
				}
			}

			/// <summary>
			/// CompareString with textCompare false compares Notes ordinally and case-sensitively
			/// and treats null as an empty string. Any row sharing Reference's OrderId is rejected,
			/// including the reference row itself.
			/// </summary>
			internal bool MatchesSameNameDifferentId(InternalDataSet.InternalDataRow row)
			{
				return Operators.CompareString(row.Notes, Reference.Notes, false) == 0 && row.OrderId != Reference.OrderId;
			}

			internal bool MatchesElementKey(AccountDataSet.AccountRow row)
			{
				return row.AccountId == Reference.ProductId;
			}

			internal bool MatchesItemCode(AccountSet.AccountEntry entry)
			{
				return entry.A == Reference.Token;
			}
		}

		internal sealed class GuidFilter
		{
			public Guid TargetId;

			public GuidFilter(GuidFilter other)
			{
				if (other != null)
				{
					TargetId = other.TargetId;
				}
			}

			internal bool MatchesTargetId(Guid id)
			{
				return id == TargetId;
			}
		}

		internal sealed class DeclarationFilter
		{
			public CreditorRegistryDataSet.CreditorRow2 MemberReference;

			public DeclarationFilter(DeclarationFilter other)
			{
				if (other != null)
				{
					MemberReference = other.MemberReference;
				}
			}

			/// <summary>
			/// Compares the value returned by flow.A() with MemberReference.ParentId2, so
			/// MemberReference must be assigned first.
			/// </summary>
			internal bool MatchesMemberCode(CashFlow flow)
			{
				return flow.A() == MemberReference.ParentId2;
			}
		}

		internal sealed class NameFilter
		{
			public Guid TransferId;

			public NameFilter(NameFilter other)
			{
				if (other != null)
				{
					TransferId = other.TransferId;
				}
			}

			internal bool MatchesTransferId(CreditorRegistryDataSet.CreditorRow row)
			{
				return row.A == TransferId;
			}
		}

		internal sealed class DebtorFilter
		{
			public Guid TransferKey;

			public DebtorFilter(DebtorFilter other)
			{
				if (other != null)
				{
					TransferKey = other.TransferKey;
				}
			}

			internal bool MatchesTransferKey(CreditorRegistryDataSet.CreditorRow row)
			{
				return row.A == TransferKey;
			}
		}

		/// <summary>
		/// LinkSourceFilter, LinkTargetFilter and LinkSinkFilter all compare row.A with
		/// LinkReference.B in the same way; only the class and method names differ.
		/// </summary>
		internal sealed class LinkSourceFilter
		{
			public DebtAccount.ItemListRow LinkReference;

			public LinkSourceFilter(LinkSourceFilter other)
			{
				if (other != null)
				{
					LinkReference = other.LinkReference;
				}
			}

			internal bool MatchesLinkTarget(ItemGroup.AssetCategoryRow row)
			{
				return row.A == LinkReference.B;
			}
		}

		internal sealed class LinkTargetFilter
		{
			public DebtAccount.ItemListRow LinkReference;

			public LinkTargetFilter(LinkTargetFilter other)
			{
				if (other != null)
				{
					LinkReference = other.LinkReference;
				}
			}

			internal bool MatchesLinkSource(ItemGroup.AssetCategoryRow row)
			{
				return row.A == LinkReference.B;
			}
		}

		internal sealed class LinkSinkFilter
		{
			public DebtAccount.ItemListRow LinkReference;

			public LinkSinkFilter(LinkSinkFilter other)
			{
				if (other != null)
				{
					LinkReference = other.LinkReference;
				}
			}

			internal bool MatchesLinkSink(ItemGroup.AssetCategoryRow row)
			{
				return row.A == LinkReference.B;
			}
		}

		internal sealed class PaidAfterCutoffFilter
		{
			public DateTime CutoffDate;
			/// <summary>
			/// PaidPredicate and ActivePredicate are not copied by the copy constructor, so a copy
			/// starts with both null.
			/// </summary>
			public Func<InternalDataSet.FlagRow, bool> PaidPredicate;
			public Func<InternalDataSet.FlagRow, bool> ActivePredicate;

			public PaidAfterCutoffFilter(PaidAfterCutoffFilter other)
			{
				if (other != null)
				{
					CutoffDate = other.CutoffDate;
				}
			}

			/// <summary>
			/// Same test as IsActiveAfterCutoff: a row created exactly at CutoffDate passes, and it
			/// must also be published.
			/// </summary>
			internal bool IsPaidAfterCutoff(InternalDataSet.FlagRow row)
			{
				return DateTime.Compare(row.CreatedDate, CutoffDate) >= 0 && row.IsPublished;
			}

			internal bool IsActiveAfterCutoff(InternalDataSet.FlagRow row)
			{
				return DateTime.Compare(row.CreatedDate, CutoffDate) >= 0 && row.IsPublished;
			}
		}

		internal sealed class DeadlineFilter
		{
			public DateTime Deadline;

			public DeadlineFilter(DeadlineFilter other)
			{
				if (other != null)
				{
					Deadline = other.Deadline;
				}
			}

			/// <summary>
			/// The bound is inclusive, so a row updated exactly at Deadline counts as due.
			/// </summary>
			internal bool IsDueBeforeDeadline(InternalDataSet.InternalDataRow row)
			{
				return DateTime.Compare(row.UpdatedAt, Deadline) <= 0;
			}
		}

		internal sealed class EligibilityFilter
		{
			public DateTime Deadline;

			public EligibilityFilter(EligibilityFilter other)
			{
				if (other != null)
				{
					Deadline = other.Deadline;
				}
			}

			/// <summary>
			/// Rows that are inactive, not archived, or updated after Deadline are rejected first,
			/// and the rest pass by Count. Count 1 needs IsReadOnly, Count 2 or 3 needs IsLocked,
			/// and any other Count, such as 0 or 4, fails. Example: an active, archived row with
			/// Count 2, IsLocked true and UpdatedAt equal to Deadline passes.
			/// </summary>
			internal bool IsEligibleByDeadline(InternalDataSet.InternalDataRow row)
			{
				if (!row.IsActive || !row.IsArchived || DateTime.Compare(row.UpdatedAt, Deadline) > 0)
				{
					return false;
				}
				return (row.Count == 1 && row.IsReadOnly)
					|| (row.Count == 2 && row.IsLocked)
					|| (row.Count == 3 && row.IsLocked);
			}
		}

		internal sealed class NameMatchFilter
		{
			public MailOutDataSet.MailOutRow Record;

			public NameMatchFilter(NameMatchFilter other)
			{
				if (other != null)
				{
					Record = other.Record;
				}
			}

			/// <summary>
			/// Body is compared ordinally and case-sensitively, with null equal to an empty string.
			/// LabelMatchFilter.MatchesSameLabel applies the identical test.
			/// </summary>
			internal bool MatchesSameName(MailOutDataSet.MailOutRow row)
			{
				return Operators.CompareString(row.Body, Record.Body, false) == 0;
			}
		}

		internal sealed class LabelMatchFilter
		{
			public MailOutDataSet.MailOutRow Record;

			public LabelMatchFilter(LabelMatchFilter other)
			{
				if (other != null)
				{
					Record = other.Record;
				}
			}

			internal bool MatchesSameLabel(MailOutDataSet.MailOutRow row)
			{
				return Operators.CompareString(row.Body, Record.Body, false) == 0;
			}
		}

		/// <summary>
		/// The five NonZeroSum filters share one test: Balance3 is not zero and CreditorId equals
		/// the stored Guid. Only the field and method names differ.
		/// </summary>
		internal sealed class NonZeroSumByIdFilter
		{
			public Guid OwnerId;

			public NonZeroSumByIdFilter(NonZeroSumByIdFilter other)
			{
				if (other != null)
				{
					OwnerId = other.OwnerId;
				}
			}

			internal bool HasNonZeroSumForOwner(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.Balance3 != decimal.Zero && row.CreditorId == OwnerId;
			}
		}

		internal sealed class NonZeroSumByKeyFilter
		{
			public Guid OwnerKey;

			public NonZeroSumByKeyFilter(NonZeroSumByKeyFilter other)
			{
				if (other != null)
				{
					OwnerKey = other.OwnerKey;
				}
			}

			internal bool HasNonZeroSumForKey(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.Balance3 != decimal.Zero && row.CreditorId == OwnerKey;
			}
		}

		internal sealed class NonZeroSumByRefFilter
		{
			public Guid RefId;

			public NonZeroSumByRefFilter(NonZeroSumByRefFilter other)
			{
				if (other != null)
				{
					RefId = other.RefId;
				}
			}

			internal bool HasNonZeroSumForRef(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.Balance3 != decimal.Zero && row.CreditorId == RefId;
			}
		}

		internal sealed class NonZeroSumByCodeFilter
		{
			public Guid CodeId;

			public NonZeroSumByCodeFilter(NonZeroSumByCodeFilter other)
			{
				if (other != null)
				{
					CodeId = other.CodeId;
				}
			}

			internal bool HasNonZeroSumForCode(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.Balance3 != decimal.Zero && row.CreditorId == CodeId;
			}
		}

		internal sealed class NonZeroSumByTokenFilter
		{
			public Guid TokenId;

			public NonZeroSumByTokenFilter(NonZeroSumByTokenFilter other)
			{
				if (other != null)
				{
					TokenId = other.TokenId;
				}
			}

			internal bool HasNonZeroSumForToken(CreditorRegistryDataSet.CreditorRegistryRow row)
			{
				return row.Balance3 != decimal.Zero && row.CreditorId == TokenId;
			}
		}

		internal sealed class InitiatorGenitiveNameBuilder
		{
			public string Title;
			/// <summary>
			/// Only Title is copied by the copy constructor. Owner must be assigned before a
			/// Manager initiator is handled, because that branch calls Owner.Taxes() and
			/// Owner.GetPrimaryGuid().
			/// </summary>
			public ReportBase Owner;

			public InitiatorGenitiveNameBuilder(InitiatorGenitiveNameBuilder other)
			{
				if (other != null)
				{
					Title = other.Title;
				}
			}

			/// <summary>
			/// The name source is chosen by InitiatorType, and any type not listed below throws
			/// ArgumentException.
			/// </summary>
			internal string BuildInitiatorName(MeetingInitiator initiator)
			{
				switch (initiator.InitiatorType)
				{
					case InitiatorType.Manager:
					{
						// With no manager row the result is an empty string, returned before any
						// position text or declension is computed.
						ManagerDataSet.ManagerRow manager = Owner.Taxes().Managers.FirstOrDefault();
						if (manager == null)
						{
							return string.Empty;
						}
						string position;
						// The asset type found for Owner's primary Guid picks one of four position
						// texts: B and D share one, A and C another, E, e and F a third, and every
						// other value the fourth.
						switch (RecordHelper.FindAssetType(Owner.GetPrimaryGuid(), null))
						{
							case RecordHelper.OwnershipType2.B:
							case RecordHelper.OwnershipType2.D:
								position = StringTable.avi();
								break;
							case RecordHelper.OwnershipType2.A:
							case RecordHelper.OwnershipType2.C:
								position = StringTable.avI();
								break;
							case RecordHelper.OwnershipType2.E:
							case RecordHelper.OwnershipType2.e:
							case RecordHelper.OwnershipType2.F:
								position = StringTable.avj();
								break;
							default:
								position = StringTable.avJ();
								break;
						}
						DeclensionFIOInfo fio = FioDeclension.Decline(manager);
						// The result joins the position text, Title and the manager's full name in
						// the genitive, with StringTable.d() between each pair.
						return string.Concat(position, StringTable.d(), Title, StringTable.d(), DeclensionExtensions.DeclineFullName(fio, Padezh.Genitive));
					}
					case InitiatorType.CommCreditors:
						return StringTable.dUO();
					case InitiatorType.CreditorPerson:
						// initiator.Sex is nullable, and .Value throws InvalidOperationException
						// when it has no value. The negated flag is what
						// TitleDeclensionFormatter.A receives.
						return TitleDeclensionFormatter.A(initiator.LastName, initiator.FirstName, initiator.MiddleName, Padezh.Genitive, !initiator.Sex.Value, null);
					case InitiatorType.CreditorCompany:
						// ShortName is used when present; a null or empty ShortName falls back to
						// FullName.
						return string.IsNullOrEmpty(initiator.ShortName) ? initiator.FullName : initiator.ShortName;
					default:
						throw new ArgumentException(StringTable.dpl());
				}
			}
		}

		internal sealed class InitiatorAddressNameBuilder
		{
			public string Title;
			public ReportBase Owner;

			public InitiatorAddressNameBuilder(InitiatorAddressNameBuilder other)
			{
				if (other != null)
				{
					Title = other.Title;
				}
			}

			/// <summary>
			/// The branches match BuildInitiatorName except for Manager, whose position text comes
			/// from the first procedure row through FoundationTextBuilder instead of from the asset
			/// type.
			/// </summary>
			internal string BuildInitiatorNameWithAddress(MeetingInitiator initiator)
			{
				switch (initiator.InitiatorType)
				{
					case InitiatorType.Manager:
					{
						ManagerDataSet.ManagerRow manager = Owner.Taxes().Managers.FirstOrDefault();
						// This is read before the manager null check, so Owner.Loans() runs even
						// when the method then returns an empty string. procedure is null when A
						// has no rows.
						ManagerProcedureDataSet.ManagerProcedureRow procedure = Owner.Loans().A.FirstOrDefault();
						if (manager == null)
						{
							return string.Empty;
						}
						string position = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Genitive, false, false, true);
						DeclensionFIOInfo fio = FioDeclension.Decline(manager);
						return string.Concat(position, StringTable.d(), Title, StringTable.d(), DeclensionExtensions.DeclineFullName(fio, Padezh.Genitive));
					}
					case InitiatorType.CommCreditors:
						return StringTable.dUO();
					case InitiatorType.CreditorPerson:
						return TitleDeclensionFormatter.A(initiator.LastName, initiator.FirstName, initiator.MiddleName, Padezh.Genitive, !initiator.Sex.Value, null);
					case InitiatorType.CreditorCompany:
						return string.IsNullOrEmpty(initiator.ShortName) ? initiator.FullName : initiator.ShortName;
					default:
						throw new ArgumentException(StringTable.dpl());
				}
			}
		}

		/// <summary>
		/// Each call reads the first row of Source.A, so Source must be assigned and must hold at
		/// least one row. The Code and CodeStrict methods compare the same field.
		/// </summary>
		internal sealed class FirstEntryFilter
		{
			public ManagerProcedureDataSet Source;

			internal bool MatchesFirstEntryCode(global::DataSync.t.CreditorMeetingRow entry)
			{
				return entry.A == Source.A[0].IdentifierValue9;
			}

			internal bool MatchesFirstEntryDate(global::DataSync.t.CreditorMeetingRow entry)
			{
				return entry.A == Source.A[0].aE;
			}

			internal bool MatchesFirstEntryCodeStrict(global::DataSync.t.CreditorMeetingRow entry)
			{
				return entry.A == Source.A[0].IdentifierValue9;
			}
		}

		/// <summary>
		/// Applies the same three comparisons as FirstEntryFilter against Source.A[0], under
		/// different method names.
		/// </summary>
		internal sealed class ItemFilterFallback
		{
			public ManagerProcedureDataSet Source;

			internal bool MatchesPrimaryEntryCode(global::DataSync.t.CreditorMeetingRow entry)
			{
				return entry.A == Source.A[0].IdentifierValue9;
			}

			internal bool MatchesPrimaryEntryDate(global::DataSync.t.CreditorMeetingRow entry)
			{
				return entry.A == Source.A[0].aE;
			}

			internal bool MatchesPrimaryEntryCodeStrict(global::DataSync.t.CreditorMeetingRow entry)
			{
				return entry.A == Source.A[0].IdentifierValue9;
			}
		}

		public enum SearchMode
		{
			Exact,
			Partial
		}

		/// <summary>
		/// The document is passed by ref, so an implementation may replace the caller's XmlDocument
		/// as well as return the node it builds for the row.
		/// </summary>
		public delegate XmlNode XmlNodeBuilder(ref XmlDocument document, InternalDataSet.FlagRow2 row);

	}  

}
