/*
 * Builds, versions and describes procedure records held in ManagerProcedureDataSet tables, reading
 * procedure-type, debtor, manager and contact data through the repository classes. Several paths
 * first map a procedure type to its parent with FindActiveId and fall back to the type itself when
 * that yields Guid.Empty: due-date computation, final-state checks and document notes.
 * GetRequiredItems works out which related kinds a parent/item pair still lacks by repeatedly
 * resetting the RowFilter on the data set's default view and counting what remains visible. The
 * text builders assemble document sentences from StringTable fragments and row fields, and
 * GetRowValueText reads any typed row column by name through reflection.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
using GARTARO.Domain;
using AmaCore;
using App.Data;
using App.Data4;
using App.Resources;
using Contacts;
using CreditorRegistry;
using DataAccess;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Declension;

namespace DataSync
{
	public partial class ProcedureService
	{
		/// <summary>
		/// Replaces the loaded record with a new version and inserts it. The whole value array is
		/// copied from the first loaded row before the identifier, type and date are overwritten,
		/// so every other column carries over unchanged. The original row is removed and the
		/// revised one added before InsertBooking runs, so the table handed over holds the new
		/// version in its place. The returned row is the one passed to InsertBooking.
		/// </summary>
		public static ManagerProcedureDataSet.ManagerProcedureRow CreateDocumentVersion(Guid firstKey, Guid secondKey, Guid thirdKey, Guid procedureTypeId, DateTime versionDate, User user)
		{
			ManagerProcedureDataSet dataSet = LoadBooking(firstKey, secondKey, thirdKey);
			ManagerProcedureDataSet.ManagerProcedureRow current = dataSet.ManagerProcedures[0];
			ManagerProcedureDataSet.ManagerProcedureRow revised = NewBookingRow(dataSet);
			revised.ItemArray = current.ItemArray;
			// A fresh identifier is needed because the copied ItemArray also carried the original
			// row's IdentifierValue4.
			revised.IdentifierValue4 = Guid.NewGuid();
			revised.ProcedureTypeId = procedureTypeId;
			revised.DateValue2 = versionDate;
			// Logged from the original row, before it leaves the table.
			Log.InfoFormat(StringTable.VersionCreatedLogFormat(), current.LogValue1, current.LogValue2);
			dataSet.ManagerProcedures.RemoveManagerProcedureRow(dataSet.ManagerProcedures[0]);
			dataSet.ManagerProcedures.AddManagerProcedureRow(revised);
			InsertBooking(dataSet, user, null);
			return revised;
		}

		/// <summary>
		/// Returns the start date moved forward by a period chosen from the procedure type. A date
		/// outside the two groups of types comes back as DateTime.MinValue.
		/// </summary>
		private static DateTime ComputeDueDate(DateTime startDate, Guid procedureTypeId, Guid debtorId)
		{
			// FindActiveId yields the parent type id, or Guid.Empty when the type has no parent,
			// so a top-level type is compared by its own id.
			Guid typeId = FindActiveId(procedureTypeId);
			if (typeId == Guid.Empty)
			{
				typeId = procedureTypeId;
			}
			DateTime dueDate;
			if (typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Base))
			{
				// AddMonths clamps to the month's last day, so 31 January gives 28 or 29 February.
				dueDate = startDate.AddMonths(1);
			}
			else if (typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary) || typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Tertiary) || typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Quaternary) || typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.SpecialSecondary) || typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Special) || typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.SpecialTertiary))
			{
				// For this group of six types the period is three months when the debtor has a
				// default debtor record and two months otherwise. For example, 15 March becomes 15
				// June or 15 May.
				if (DebtorRepository.HasDefaultDebtor(debtorId, null))
				{
					dueDate = startDate.AddMonths(3);
				}
				else
				{
					dueDate = startDate.AddMonths(2);
				}
			}
			else
			{
				dueDate = DateTime.MinValue;
			}
			return dueDate;
		}

		/// <summary>
		/// An explicitly stored DateValue10 wins whenever the Column17 check reports a value.
		/// Otherwise the date is derived from DateValue4 through ComputeDueDate.
		/// </summary>
		public static DateTime GetExpiryDate(ManagerProcedureDataSet.ManagerProcedureRow row)
		{
			DateTime expiryDate;
			if (row.IsColumn17Null())
			{
				// A year of 1900 or earlier is treated like an absent start date, and MinValue is
				// returned without any type lookup.
				if (!row.IsColumn02Null() && row.DateValue4.Year > 1900)
				{
					expiryDate = ComputeDueDate(row.DateValue4, row.ProcedureTypeId, row.DebtorId);
				}
				else
				{
					expiryDate = DateTime.MinValue;
				}
			}
			else
			{
				expiryDate = row.DateValue10;
			}
			return expiryDate;
		}

		/// <summary>
		/// Collects the procedure kinds that should still be offered for a parent/item pair: those
		/// with no matching record yet in the loaded set. A derived type is judged by its parent
		/// type. Each branch names the kinds to check for that base type. Each check filters the
		/// same data set and may append entries, so the list keeps the order of the checks. A base
		/// type outside every branch returns an empty list.
		/// </summary>
		public static List<NamedKey> GetRequiredItems(Guid parentId, Guid itemId, Guid typeId)
		{
			List<NamedKey> items = new List<NamedKey>();
			ManagerProcedureDataSet dataSet = LoadByParentAndItem(parentId, itemId);
			// The parent/item prefix is reused by every kind check below. Each check appends its
			// own kind condition to it.
			string filter = string.Format(StringTable.ParentItemFilterFormat(), parentId, itemId);
			// Indexing [0] throws if the type id has no record.
			RecordSet2.ProcedureTypeRecord typeRecord = RecordQueries.LoadByIdInTransaction(typeId, null, null).ProcedureTypes[0];
			Guid baseTypeId;
			if (typeRecord.IsDerived)
			{
				baseTypeId = typeRecord.ParentId;
			}
			else
			{
				baseTypeId = typeRecord.Id;
			}
			if (baseTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Base))
			{
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateBase), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateBase), filter);
				// The returned flag means no matching record was found, so the Quaternary kind is
				// checked only when Secondary is still missing.
				bool secondaryMissing = AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary), filter);
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Tertiary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Tertiary), filter);
				if (secondaryMissing)
				{
					AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Quaternary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Quaternary), filter);
				}
			}
			else if (baseTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateBase))
			{
				// In several branches the kind added differs from the mapped kind passed second.
				// Both go into the filter, so an existing record of either kind counts as present.
				bool primaryMissing = AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary), filter);
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateTertiary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Tertiary), filter);
				if (primaryMissing)
				{
					AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateQuaternary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Quaternary), filter);
				}
			}
			else if (baseTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary))
			{
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Tertiary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Tertiary), filter);
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary), filter);
			}
			else if (baseTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary))
			{
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateTertiary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Tertiary), filter);
			}
			else if (baseTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Tertiary))
			{
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary), filter);
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateTertiary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateTertiary), filter);
			}
			else if (baseTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateTertiary))
			{
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary), filter);
			}
			else if (baseTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Quaternary))
			{
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary), filter);
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateQuaternary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateQuaternary), filter);
			}
			else if (baseTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.AlternateQuaternary))
			{
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary), filter);
			}
			else if (baseTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Special))
			{
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.SpecialSecondary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.SpecialSecondary), filter);
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.SpecialTertiary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.SpecialTertiary), filter);
			}
			else if (baseTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.SpecialSecondary))
			{
				// The fallback entry is considered only when this type is the SpecialSecondary
				// type itself, not a type derived from it. It is added ahead of the
				// SpecialTertiary entries.
				if (typeRecord.IsParentIdNull() || typeRecord.Id == baseTypeId)
				{
					AddFallbackEntry(dataSet, items, filter);
				}
				AddEntryIfMissing(dataSet, items, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.SpecialTertiary), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.SpecialTertiary), filter);
			}
			return items;
		}

		/// <summary>
		/// Returns true when no row matched the combined filter, whether or not AddActiveEntries
		/// then finds anything to add. The RowFilter stays set on the shared default view after
		/// return, and the next check overwrites it.
		/// </summary>
		private static bool AddEntryIfMissing(ManagerProcedureDataSet dataSet, List<NamedKey> items, Guid kindId, Guid mappedKindId, string filterPrefix)
		{
			bool added = false;
			dataSet.ManagerProcedures.DefaultView.RowFilter = filterPrefix + string.Format(StringTable.KindFilterFormat(), kindId, mappedKindId);
			if (dataSet.ManagerProcedures.DefaultView.Count == 0)
			{
				AddActiveEntries(items, kindId);
				added = true;
			}
			return added;
		}

		/// <summary>
		/// Adds the name and id of each type record loaded for the kind that is not derived and has
		/// a parent id. An empty result adds nothing.
		/// </summary>
		private static void AddActiveEntries(List<NamedKey> items, Guid kindId)
		{
			RecordSet2 records = RecordQueries.LoadByIdFiltered(kindId);
			// The explicit enumerator with Dispose in finally behaves as a foreach loop.
			IEnumerator<RecordSet2.ProcedureTypeRecord> enumerator = default(IEnumerator<RecordSet2.ProcedureTypeRecord>);
			try
			{
				enumerator = records.ProcedureTypes.GetEnumerator();
				while (enumerator.MoveNext())
				{
					RecordSet2.ProcedureTypeRecord record = enumerator.Current;
					if (!record.IsDerived && !record.IsParentIdNull())
					{
						items.Add(new NamedKey(record.Name, record.Id));
					}
				}
			}
			finally
			{
				if (enumerator != null)
				{
					enumerator.Dispose();
				}
			}
		}

		/// <summary>
		/// Adds the Special type itself, taking only its first record, when the filtered view shows
		/// no matching row. The prefix is placed inside the format string instead of concatenated,
		/// unlike AddEntryIfMissing.
		/// </summary>
		private static void AddFallbackEntry(ManagerProcedureDataSet dataSet, List<NamedKey> items, string filterPrefix)
		{
			Guid kindId = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Special);
			dataSet.ManagerProcedures.DefaultView.RowFilter = string.Format(StringTable.FallbackKindFilterFormat(), filterPrefix, kindId);
			if (dataSet.ManagerProcedures.DefaultView.Count == 0)
			{
				RecordSet2 records = RecordQueries.LoadByIdInTransaction(kindId, null, null);
				if (records.ProcedureTypes.Count > 0)
				{
					RecordSet2.ProcedureTypeRecord record = records.ProcedureTypes[0];
					items.Add(new NamedKey(record.Name, record.Id));
				}
			}
		}

		/// <summary>
		/// Overwrites TextValue6 on every row with a name formatted from the last, first and middle
		/// names. Rows are changed in place and nothing else is touched.
		/// </summary>
		private static void UpdateStatuses(ManagerProcedureDataSet dataSet)
		{
			IEnumerator<ManagerProcedureDataSet.ManagerProcedureRow> enumerator = default(IEnumerator<ManagerProcedureDataSet.ManagerProcedureRow>);
			try
			{
				enumerator = dataSet.ManagerProcedures.GetEnumerator();
				while (enumerator.MoveNext())
				{
					ManagerProcedureDataSet.ManagerProcedureRow row = enumerator.Current;
					row.TextValue6 = TextUtils.FormatNameInitials(row.LastName, row.FirstName, row.MiddleName);
				}
			}
			finally
			{
				if (enumerator != null)
				{
					enumerator.Dispose();
				}
			}
		}

		/// <summary>
		/// With includeAll the caller gets the same instance back, so later edits reach the source.
		/// Otherwise the rows matching ActiveRowsFilter are merged into a new, separate data set.
		/// </summary>
		private static ManagerProcedureDataSet ResolveDocumentSet(bool includeAll, ManagerProcedureDataSet source)
		{
			ManagerProcedureDataSet result;
			if (includeAll)
			{
				result = source;
			}
			else
			{
				ManagerProcedureDataSet filtered = new ManagerProcedureDataSet();
				filtered.Merge(source.ManagerProcedures.Select(StringTable.ActiveRowsFilter()));
				result = filtered;
			}
			return result;
		}

		/// <summary>
		/// Returns the parent id of the type's record, or Guid.Empty when no record exists or its
		/// parent id is null. Callers use Empty as the signal to fall back to the type's own id.
		/// </summary>
		public static Guid FindActiveId(Guid typeId)
		{
			RecordSet2 records = RecordQueries.LoadByIdInTransaction(typeId, null, null);
			Guid parentId = Guid.Empty;
			if (records.ProcedureTypes.Count > 0)
			{
				RecordSet2.ProcedureTypeRecord record = records.ProcedureTypes[0];
				if (!record.IsParentIdNull())
				{
					parentId = record.ParentId;
				}
			}
			return parentId;
		}

		/// <summary>
		/// Same lookup as FindActiveId, but it runs on the caller's connection and optional
		/// transaction.
		/// </summary>
		public static Guid FindActiveIdWithConnection(Guid typeId, IDbConnection connection, IDbTransaction transaction = null)
		{
			RecordSet2 records = (RecordSet2)RecordQueries.LoadByIdOnConnection(typeId, connection, transaction);
			Guid parentId = Guid.Empty;
			if (records.ProcedureTypes.Count > 0)
			{
				RecordSet2.ProcedureTypeRecord record = records.ProcedureTypes[0];
				if (!record.IsParentIdNull())
				{
					parentId = record.ParentId;
				}
			}
			return parentId;
		}

		/// <summary>
		/// True when either the type itself or its parent is one of the three listed kinds. For
		/// example, a derived type whose parent is Quaternary counts.
		/// </summary>
		public static bool IsFinalState(Guid typeId)
		{
			Guid parentId = FindActiveId(typeId);
			return typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary) || typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Quaternary) || typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.SpecialSecondary) || parentId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary) || parentId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Quaternary) || parentId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.SpecialSecondary);
		}

		/// <summary>
		/// Loads all procedure rows for a parent/item pair through the shared connection. Any
		/// failure, including one while adding parameters or filling, is rethrown as
		/// DataAccessException with the original exception inside.
		/// </summary>
		public static ManagerProcedureDataSet LoadDocumentSet(Guid parentId, Guid itemId)
		{
			try
			{
				RegistryAdapter adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
				ManagerProcedureDataSet dataSet = new ManagerProcedureDataSet();
				adapter.DataAdapter.SelectCommand = adapter.SelectByDepProcParID;
				DbAdapterHelper.AddValueParameter(adapter.SelectByDepProcParID, StringTable.ParentIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(parentId)));
				DbAdapterHelper.AddValueParameter(adapter.SelectByDepProcParID, StringTable.ItemIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(itemId)));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (Exception ex)
			{
				// Records the error in the Visual Basic runtime's error state before the wrapped
				// exception is thrown.
				ProjectData.SetProjectError(ex);
				throw new DataAccessException(StringTable.LoadDocumentSetError(), ex);
			}
		}

		/// <summary>
		/// Reads only the first row. An empty table makes the indexer throw.
		/// </summary>
		public static DateTime GetEffectiveDate(ManagerProcedureDataSet dataSet)
		{
			return GetRowEffectiveDate(dataSet.ManagerProcedures[0]);
		}

		/// <summary>
		/// Returns the later of DateValue8 and DateValue2, considering DateValue8 only when the
		/// Column15 check reports a value. For example, 10 May against 1 May gives 10 May. Equal
		/// dates give DateValue2.
		/// </summary>
		public static DateTime GetRowEffectiveDate(ManagerProcedureDataSet.ManagerProcedureRow row)
		{
			DateTime effectiveDate;
			if (!row.IsColumn15Null() && DateTime.Compare(row.DateValue8, row.DateValue2) > 0)
			{
				effectiveDate = row.DateValue8;
			}
			else
			{
				effectiveDate = row.DateValue2;
			}
			return effectiveDate;
		}

		/// <summary>
		/// Appends a one-line header describing the opening document (useStart) or the closing one.
		/// Nothing is appended when useStart is false and ShortValue2 is -1, or when no contact
		/// exists for IdentifierValue2.
		/// </summary>
		public static void AppendDocumentHeader(ManagerProcedureDataSet.ManagerProcedureRow row, StringBuilder text, bool useStart = true)
		{
			if (useStart || row.ShortValue2 != -1)
			{
				BankContactCollection contacts = AddressRepository.LoadByKey(row.IdentifierValue2, null, null);
				if (contacts.Items.Count > 0)
				{
					// ShortValue1 picks the wording and whose name is declined into the genitive.
					// The value 0 is tested first, so it keeps its wording even in closing mode.
					// Every other value uses the second wording in closing mode and the issuer
					// name only in opening mode.
					if (row.ShortValue1 == 0)
					{
						text.Append(StringTable.HeaderPrefixKind0());
						text.Append(TextUtils.DeclinePhrase(contacts.Items[0].Name, Padezh.Genitive)).Append(StringTable.Separator());
					}
					else if (row.ShortValue1 == 1 || !useStart)
					{
						text.Append(StringTable.HeaderPrefixKind1());
						text.Append(TextUtils.DeclinePhrase(contacts.Items[0].Name, Padezh.Genitive)).Append(StringTable.Separator());
					}
					else
					{
						text.Append(StringTable.HeaderPrefixKind2());
						text.Append(TextUtils.DeclinePhrase(row.StartIssuer, Padezh.Genitive)).Append(StringTable.Separator());
					}
					text.Append(StringTable.DatePrefix());
					if (useStart)
					{
						text.Append(CommonHelpers.FormatDate(row.DateValue1, CommonHelpers.DateMode.Short)).Append(StringTable.HeaderDateSuffix());
					}
					else
					{
						// When DateValue3 is null, the closing date falls back to
						// CommonHelpers.BaseDate.
						DateTime endDate = CommonHelpers.BaseDate();
						if (!row.IsDateValue3Null())
						{
							endDate = row.DateValue3;
						}
						text.Append(CommonHelpers.FormatDate(endDate, CommonHelpers.DateMode.Long)).Append(StringTable.Separator());
					}
					if (!row.IsColumn37Null())
					{
						text.Append(StringTable.HeaderSecondDatePrefix());
						text.Append(CommonHelpers.FormatDate(row.DateValue14, CommonHelpers.DateMode.Short)).Append(StringTable.HeaderSecondDateSuffix());
					}
					text.Append(StringTable.HeaderNumberPrefix());
					// The sign text is added only when the number does not already contain the
					// sign. The check reads StartNumber in both modes.
					if (row.StartNumber.IndexOf(StringTable.NumberSign()) == -1)
					{
						text.Append(StringTable.NumberSignText());
					}
					// Interaction.IIf evaluates both arguments, so StartNumber and EndNumber are
					// both read whatever useStart is.
					text.Append(RuntimeHelpers.GetObjectValue(Interaction.IIf(useStart, row.StartNumber, row.EndNumber)));
				}
			}
		}

		/// <summary>
		/// Composes the full document text for a row: the opening document, debtor, procedure type,
		/// manager, closing document, end date, manager info, type note and debtor address, in that
		/// order. A null row, or a row with no contact for IdentifierValue2, yields an empty
		/// string. The manager, type and debtor lookups index [0] and throw when nothing is found.
		/// </summary>
		public static string BuildDocumentText(ManagerProcedureDataSet.ManagerProcedureRow row, bool withDetails = false)
		{
			StringBuilder text = new StringBuilder();
			if (row != null)
			{
				ManagerDataSet managers = DebtorRepository2.LoadManagers(row.ManagerId);
				ManagerDataSet.ManagerRow manager = managers.Managers[0];
				RecordSet2.ProcedureTypeRecord typeRecord = RecordQueries.LoadByIdInTransaction(row.ProcedureTypeId, null, null).ProcedureTypes[0];
				CompanyInfo debtor = DebtorRepository.LoadDebtorDefault(row.DebtorId).Debtors[0];
				BankContactCollection contacts = AddressRepository.LoadByKey(row.IdentifierValue2, null, null);
				if (contacts.Items.Count > 0)
				{
					short startKind = row.ShortValue1;
					// The values 0, 1 and 2 select where the issuer name comes from. Any other
					// value appends no opening description and continues with the debtor.
					switch (startKind)
					{
						case 1:
						{
							text.Append(contacts.Items[0].Name).Append(StringTable.Separator());
							text.Append(StringTable.NumberPrefix());
							text.Append(row.StartNumber).Append(StringTable.Separator());
							text.Append(StringTable.DatePrefix());
							text.Append(CommonHelpers.FormatDate(row.DateValue1, CommonHelpers.DateMode.Long)).Append(StringTable.Separator());
							text.Append(StringTable.Kind1Suffix1());
							text.Append(StringTable.Kind1Suffix2());
							break;
						}
						case 0:
						{
							text.Append(contacts.Items[0].Name).Append(StringTable.Separator());
							text.Append(StringTable.NumberPrefix());
							text.Append(row.StartNumber).Append(StringTable.Separator());
							text.Append(StringTable.DatePrefix());
							text.Append(CommonHelpers.FormatDate(row.DateValue1, CommonHelpers.DateMode.Long)).Append(StringTable.Separator());
							text.Append(StringTable.Kind0Suffix());
							break;
						}
						case 2:
						{
							text.Append(row.StartIssuer).Append(StringTable.Separator());
							text.Append(StringTable.NumberPrefix());
							text.Append(row.StartNumber).Append(StringTable.Separator());
							text.Append(StringTable.DatePrefix());
							text.Append(CommonHelpers.FormatDate(row.DateValue1, CommonHelpers.DateMode.Long)).Append(StringTable.Separator());
							text.Append(StringTable.Kind2Suffix());
							break;
						}
					}
					text.Append(debtor.Name).Append(StringTable.Separator());
					text.Append(StringTable.PrimaryCodeLabel() + debtor.PrimaryCode + StringTable.SecondaryCodeLabel() + debtor.SecondaryCode).Append(StringTable.CodesSuffix());
					if (row.ShortValue1 == 0)
					{
						text.Append(StringTable.Kind0DebtorNote());
					}
					text.Append(StringTable.ProcedureTypeLabel()).Append(typeRecord.Title);
					// The registry and details texts are built on every call but appended only
					// when withDetails is true. DBNull columns are shown as MissingValueText.
					string managerFlagText = Conversions.ToString(Interaction.IIf(manager.Column05, StringTable.ManagerFlagTrueText(), StringTable.ManagerFlagFalseText()));
					string managerName = string.Concat(manager.Column03, StringTable.Separator(), manager.Column02);
					if (!manager.IsColumn04Null())
					{
						managerName = string.Concat(managerName, StringTable.Separator(), manager.Column04);
					}
					string registryText = string.Format(StringTable.ManagerRegistryFormat(), manager.Column30, RuntimeHelpers.GetObjectValue(Interaction.IIf(Information.IsDBNull(RuntimeHelpers.GetObjectValue(manager[StringTable.ManagerColumn1()])), StringTable.MissingValueText(), FormatSplitName(manager[StringTable.ManagerColumn1()].ToString()))));
					string detailsText = string.Format(StringTable.ManagerDetailsFormat(), RuntimeHelpers.GetObjectValue(Interaction.IIf(Information.IsDBNull(RuntimeHelpers.GetObjectValue(manager[StringTable.ManagerColumn2()])), StringTable.MissingValueText(), manager[StringTable.ManagerColumn2()])), RuntimeHelpers.GetObjectValue(Interaction.IIf(Information.IsDBNull(RuntimeHelpers.GetObjectValue(manager[StringTable.ManagerColumn3()])), StringTable.MissingValueText(), manager[StringTable.ManagerColumn3()])));
					// One phrasing is used when the opening and closing documents share kind, date
					// and issuer, compared as case-sensitive strings. Otherwise the description is
					// capitalised, and an empty Description throws on index 0.
					if (row.ShortValue1 == row.ShortValue2 && DateTime.Compare(row.DateValue1, row.DateValue3) == 0 && Operators.CompareString(row.StartIssuer, row.EndIssuer, false) == 0)
					{
						text.Append(StringTable.LocalText487()).Append(typeRecord.Description).Append(StringTable.Separator());
					}
					else
					{
						text.Append(StringTable.ProcedureKindPrefix());
						text.Append(Conversions.ToString(typeRecord.Description[0]).ToUpper()).Append(typeRecord.Description.Substring(1)).Append(StringTable.Separator());
					}
					text.Append(debtor.Name).Append(StringTable.Separator());
					text.Append(managerFlagText);
					text.Append(managerName);
					if (withDetails)
					{
						text.Append(registryText);
					}
					text.Append(StringTable.ManagerMemberPrefix());
					text.Append(DebtorRepository2.DeclineName(manager.Column16, Padezh.Genitive)).Append(StringTable.ManagerOrgSuffix());
					text.Append(StringTable.ManagerOrgTail());
					if (withDetails)
					{
						text.Append(detailsText);
					}
					text.Append(StringTable.ManagerIdPrefix()).Append(manager.Column18).Append(StringTable.ManagerIdSuffix());
					// ShortValue2 chooses the closing document's issuer: 1 and 0 use the contact
					// name, 2 uses EndIssuer. A 0 adds nothing when it equals ShortValue1, and
					// other values add no closing part.
					if (row.ShortValue2 == 1)
					{
						text.Append(StringTable.EndPrefixKind1());
						text.Append(CommonHelpers.FormatDate(row.DateValue3, CommonHelpers.DateMode.Long)).Append(StringTable.Separator());
						text.Append(StringTable.NumberPrefix());
						text.Append(row.EndNumber).Append(StringTable.Separator());
						text.Append(contacts.Items[0].Name);
					}
					else if (row.ShortValue2 == 2)
					{
						text.Append(StringTable.EndPrefixKind2());
						text.Append(CommonHelpers.FormatDate(row.DateValue3, CommonHelpers.DateMode.Long)).Append(StringTable.Separator());
						text.Append(StringTable.NumberPrefix());
						text.Append(row.EndNumber).Append(StringTable.Separator());
						text.Append(row.EndIssuer);
					}
					else if (row.ShortValue2 == 0 && row.ShortValue1 != row.ShortValue2)
					{
						text.Append(StringTable.EndPrefixKind0());
						text.Append(CommonHelpers.FormatDate(row.DateValue3, CommonHelpers.DateMode.Long)).Append(StringTable.Separator());
						text.Append(StringTable.NumberPrefix());
						text.Append(row.EndNumber).Append(StringTable.Separator());
						text.Append(contacts.Items[0].Name);
					}
					text.Append(StringTable.SentenceBreak());
					if (!row.IsColumn04Null())
					{
						text.Append(StringTable.EndDatePrefix());
						text.Append(CommonHelpers.FormatDate(row.DateValue6, CommonHelpers.DateMode.Long));
					}
					text.Append(StringTable.ManagerInfoPrefix());
					text.Append(DebtorRepository2.DescribeManager(manager.Column01, managers)).Append(StringTable.SentenceBreak());
					// Same parent-or-self resolution as ComputeDueDate. Only the Base and the
					// Secondary/Quaternary types get an extra note.
					Guid activeTypeId = FindActiveId(row.ProcedureTypeId);
					if (activeTypeId == Guid.Empty)
					{
						activeTypeId = row.ProcedureTypeId;
					}
					if (activeTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Base))
					{
						text.Append(StringTable.TypeNoteA());
					}
					else if (activeTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary) || activeTypeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Quaternary))
					{
						text.Append(StringTable.TypeNoteB());
					}
					text.Append(StringTable.DebtorAddressPrefix());
					text.Append(TextUtils.JoinParts(debtor.AddressPart1, debtor.AddressPart2, debtor.AddressPart3, debtor.AddressPart4, TextUtils.JoinMode.Standard));
					text.Append(StringTable.SentenceBreak());
				}
			}
			return text.ToString();
		}

		/// <summary>
		/// Scans the enum values in declaration order and returns the first whose mapped Guid
		/// equals the id. An unknown id returns the enum's default value, which a caller cannot
		/// tell apart from a real member with underlying value 0.
		/// </summary>
		public static RecordHelper.OwnershipType2 FindKindById(Guid id)
		{
			foreach (object value in Enum.GetValues(typeof(RecordHelper.OwnershipType2)))
			{
				RecordHelper.OwnershipType2 kind = (RecordHelper.OwnershipType2)value;
				if (id == RecordHelper.GetEnumGuid(kind))
				{
					return kind;
				}
			}
			return default(RecordHelper.OwnershipType2);
		}

		/// <summary>
		/// Reads a typed row column by name through reflection, returning defaultText when the
		/// column is unknown or its null-check method reports null. The type is taken from the last
		/// property whose name merely contains propertyName. The value is then read from the
		/// property with exactly that name, so the two can differ. When no method name matches the
		/// null-check pattern, the result is an empty string, not defaultText.
		/// </summary>
		public static string GetRowValueText(DataRow row, string propertyName, string defaultText = "______")
		{
			Type rowType = row.GetType();
			Type propertyType = null;
			PropertyInfo[] properties = rowType.GetProperties();
			for (int i = 0; i < properties.Length; i++)
			{
				PropertyInfo property = properties[i];
				if (property.Name.Contains(propertyName))
				{
					propertyType = property.PropertyType;
				}
			}
			if (propertyType == null)
			{
				return defaultText;
			}
			MethodInfo[] methods = rowType.GetMethods();
			for (int i = 0; i < methods.Length; i++)
			{
				MethodInfo method = methods[i];
				// The match is case-insensitive and by substring, and the first matching method is
				// invoked with no arguments. It must be parameterless and return something
				// convertible to Boolean.
				if (method.Name.ToLower().Contains((StringTable.NullCheckPrefix() + propertyName + StringTable.NullCheckSuffix()).ToLower()))
				{
					if (Conversions.ToBoolean(method.Invoke(row, null)))
					{
						return defaultText;
					}
					PropertyInfo[] candidates = rowType.GetProperties();
					for (int j = 0; j < candidates.Length; j++)
					{
						PropertyInfo candidate = candidates[j];
						if (Operators.CompareString(candidate.Name, propertyName, false) == 0)
						{
							if (Operators.CompareString(propertyType.Name, StringTable.DateTimeTypeName(), false) == 0)
							{
								// DateTime values are shown as a short date in the current
								// culture. Every other type uses its ToString.
								return Convert.ToDateTime(RuntimeHelpers.GetObjectValue(candidate.GetValue(row, null))).ToShortDateString();
							}
							return candidate.GetValue(row, null).ToString();
						}
					}
				}
			}
			return string.Empty;
		}
	}
}
