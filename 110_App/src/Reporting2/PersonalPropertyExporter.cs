/*
 * Exports a person's property records, loaded by a Guid, into a UTF-8 text file in the temp folder
 * and returns it wrapped in a TextContent, or null when there are no records. ExportToFile turns
 * each row into a typed property item, groups items by GroupId and resolves each group's display
 * name through GetGroupName. DescribeItems then maps the group's asset kind to the matching
 * Describe overload. Each overload builds one line per item from fields cleaned by Clean and
 * JoinDetails, and ends it with sale, debt or exclusion markers. WriteSection writes a group only
 * if at least one line is non-empty, and immovable-property groups are held back and written last,
 * sorted by name.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Collections;
using System.Linq;
using System.Data;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using log4net;
using App.Resources;
using App.Data4;

namespace Reporting2
{
    using System;

    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class PersonalPropertyExporter
	{
		/// <summary>
		/// Category rows loaded on first need by GetGroupName and then reused for every later
		/// lookup on this instance; null until then.
		/// </summary>
		private global::CreditorRegistry.ItemGroup assetCategories;
		/// <summary>
		/// Texts that JoinDetails treats as a missing value, compared after trimming with exact,
		/// case-sensitive equality.
		/// </summary>
		private readonly string[] emptyValues;
		private static readonly ILog log = LogManager.GetLogger(typeof(PersonalPropertyExporter));

		public PersonalPropertyExporter()
		{
			this.assetCategories = null;
			this.emptyValues = new string[] { StringTable.nH(), StringTable.CbZ(), StringTable.Cbz(), StringTable.CCA() };
		}

		public global::App.Appointments.TextContent ExportToFile(Guid aa)
		{
            // The file name comes from a format string filled with a fresh Guid, so each call
            // writes a new file in the configured temp folder.
            string aq = global::AmaCore.AppConfig.k().TempFolder();
			string ar = StringTable.CCa();
			Guid guid = Guid.NewGuid();
            string ac = string.Format(ar, guid.ToString());
			string ad = Path.Combine(aq, ac);

			global::App.Appointments.TextContent result;
			// append is false, so any existing file at the path is overwritten; the writer uses a
			// 64 KB buffer.
			using (StreamWriter streamWriter = new StreamWriter(ad, false, Encoding.UTF8, 65536))
			{
				global::CreditorRegistry.DebtAccount personPropertyTable = global::DataAccess.RecordRepository2.LoadHistory(aa);
				if (!personPropertyTable.A.Any())
				{
					result = null;
				}
				else
				{
					// Deferred query: items are deserialized when the grouping below enumerates
					// it, once per row, so the same item objects are reused by every later
					// Describe call.
					IEnumerable<BasePropertyItem> source = from row in personPropertyTable.A
														   select CreatePropertyItem(row);
					streamWriter.WriteLine(StringTable.NA());
					streamWriter.WriteLine(StringTable.Cbl());
					SortedList<string, IEnumerable<string>> sortedList = new SortedList<string, IEnumerable<string>>();
					// Groups are visited in ascending GroupId order, which fixes the order of
					// every non-immovable section in the file.
					foreach (IGrouping<Guid, BasePropertyItem> group in from bb in
																				source
																		  group bb by bb.GroupId into itemGroup
																		  orderby itemGroup.Key
																		  select itemGroup)
					{
						RecordHelper.AssetKind kind = RecordHelper.FindAssetKind(group.Key);
						string text = this.GetGroupName(group.Key);
						// A group with no resolvable name is logged and its items are left out of
						// the file.
						if (string.IsNullOrEmpty(text))
						{
							log.Error(string.Format(StringTable.CCB(), group.Key));
						}
						else
						{
							// Returns a lazy sequence, so Describe runs only when WriteSection
							// enumerates it. WriteSection enumerates it twice, so the Describe
							// overloads must give the same text on repeat calls.
							IEnumerable<string> value = this.DescribeItems(kind, group);
							if (kind == RecordHelper.AssetKind.ImmovableProperty)
							{
								// Immovable sections are buffered by name and written after all
								// other groups, in the order of the SortedList's default string
								// comparer.
								sortedList.Add(text, value);
							}
							else
							{
								this.WriteSection(streamWriter, text, value);
							}
						}
					}
					foreach (KeyValuePair<string, IEnumerable<string>> entry in sortedList)
					{
						this.WriteSection(streamWriter, entry.Key, entry.Value);
					}
					streamWriter.WriteLine(StringTable.Cbm());
					streamWriter.WriteLine(StringTable.CbM());
					result = new global::App.Appointments.TextContent(ad);
				}
			}
			return result;
		}

		private static BasePropertyItem CreatePropertyItem(global::CreditorRegistry.DebtAccount.ItemListRow row)
		{
			// The item is rebuilt from the row's stored fields, then GroupId is assigned from the
			// same row field passed to the factory, so the grouping in ExportToFile keys on it.
			BasePropertyItem item = global::Dialogs2.PropertyItemFactory.DeserializeItem(row.T, row.B);
			item.GroupId = row.B;
			return item;
		}

		private string GetGroupName(Guid aa)
		{
			// The kind name from RecordHelper wins; the category table is consulted only when that
			// name is null or blank.
			string str = RecordHelper.GetAssetKindName(aa);
			if (string.IsNullOrWhiteSpace(str))
			{
				if (this.assetCategories == null)
				{
					this.assetCategories = global::DataAccess.BalanceRepository.LoadAllRows();
				}
				// Linear search by Guid. With no match the null or blank name is returned, and
				// ExportToFile then skips the group.
				global::CreditorRegistry.ItemGroup.AssetCategoryRow category = this.assetCategories.A.FirstOrDefault((global::CreditorRegistry.ItemGroup.AssetCategoryRow cc) => cc.A == aa);
				if (category != null)
				{
					str = category.a;
				}
			}
			return str;
		}

		private IEnumerable<string> DescribeItems(RecordHelper.AssetKind aa, IEnumerable<BasePropertyItem> ab)
		{
			// Each case casts every item of the group to the kind's type, so an item of another
			// type throws InvalidCastException once WriteSection enumerates the sequence. Kinds
			// without a case are described as CustomItem.
			switch (aa)
			{
			case RecordHelper.AssetKind.ImmovableProperty:
				return from dd in ab.Cast<ImmovableItem>()
					   select this.Describe(dd);
			case RecordHelper.AssetKind.MovableProperty:
				return from de in ab.Cast<MovableItem>()
					   select this.Describe(de);
			case RecordHelper.AssetKind.Cash:
				return from df in ab.Cast<AccountItem>()
					   select this.Describe(df);
			case RecordHelper.AssetKind.Shares:
				return from dg in ab.Cast<SharesItem>()
					   select this.Describe(dg);
			case RecordHelper.AssetKind.OtherSecurities:
				return from dh in ab.Cast<OtherSecuritiesItem>()
					   select this.Describe(dh);
			case RecordHelper.AssetKind.ValuableProperty:
				return from di in ab.Cast<ValueableItem>()
					   select this.Describe(di);
			case RecordHelper.AssetKind.Receivables:
				return from dj in ab.Cast<DebtorsDebtItem>()
					   select this.Describe(dj);
			case RecordHelper.AssetKind.IntellectualProperty:
				return from dk in ab.Cast<MeansItem>()
					   select this.Describe(dk);
			}
			return from dl in ab.Cast<CustomItem>()
				   select this.Describe(dl);
		}

		private void WriteSection(TextWriter aa, string ab, IEnumerable<string> ac)
		{
			IEnumerable<string> source = ac;
			Func<string, bool> predicate = new Func<string, bool>(cc => string.IsNullOrEmpty(cc));

			// Skips the whole section, header included, when the group has no items or every
			// description is null or empty; for example, a cash group whose items all lack a
			// balance writes nothing.
			if (!source.All(predicate))
			{
				aa.WriteLine(string.Format(StringTable.CCb(), ab));
				aa.WriteLine(StringTable.CCC());
				IEnumerable<string> source2 = ac;
				Func<string, bool> predicate2 = new Func<string, bool>(cc => !string.IsNullOrEmpty(cc));

				// Empty descriptions are dropped, so each written line holds exactly one item.
				using (IEnumerator<string> enumerator = source2.Where(predicate2).GetEnumerator())
				{
					while (enumerator.MoveNext())
					{
						string arg = enumerator.Current;
						aa.WriteLine(string.Format(StringTable.CCc(), arg));
					}
				}
				aa.WriteLine(StringTable.CCD());
			}
		}

		private string Clean(string aa)
		{
			// Trims the input and maps null or whitespace-only input to string.Empty, so callers
			// can test the result with IsNullOrEmpty; for example, "  12 " becomes "12" and null
			// becomes "".
			aa = aa?.Trim();
			string result;
			if (!string.IsNullOrWhiteSpace(aa))
			{
				result = aa;
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Starts with the cleaned head text, then adds each key/value pair formatted with
		/// separator ac. Pairs whose cleaned value is empty or in emptyValues are dropped, and the
		/// list separator goes only between parts that were actually written.
		/// </summary>
		private string JoinDetails(string aa, IEnumerable<KeyValuePair<string, string>> ab, string ac = " ")
		{
			StringBuilder stringBuilder = new StringBuilder();
			aa = this.Clean(aa);
			if (!string.IsNullOrEmpty(aa))
			{
				stringBuilder.Append(aa);
			}
			using (IEnumerator<KeyValuePair<string, string>> enumerator = ab.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					KeyValuePair<string, string> current = enumerator.Current;
					string text = this.Clean(current.Value);
					if (!string.IsNullOrEmpty(text) && !this.emptyValues.Contains(text.Trim()))
					{
						if (stringBuilder.Length > 0)
						{
							stringBuilder.Append(StringTable.LocalText487());
						}
						stringBuilder.Append(string.Format(StringTable.st(), current.Key, ac, text));
					}
				}
			}
			// The closing text is appended even when nothing else was, so an item with no data
			// yields this text alone.
			stringBuilder.Append(StringTable.BJ());
			return stringBuilder.ToString();
		}

		private string Describe(ImmovableItem aa)
		{
			Dictionary<string, string> dictionary = new Dictionary<string, string>();
			// The unit text is joined before JoinDetails cleans the value, so an empty Area leaves
			// just the unit. That entry is dropped only if it cleans to empty or is listed in
			// emptyValues.
			dictionary.Add(StringTable.CCd(), aa.Area + StringTable.CCE());
			dictionary.Add(StringTable.CCe(), aa.Category);
			dictionary.Add(StringTable.CCF(), aa.Address?.FullAddress);
			dictionary.Add(StringTable.CCf(), aa.CadastralNumber);
			return this.JoinDetails(aa.Name, dictionary, StringTable.d()) + this.SaleSuffix(aa);
		}

		private string Describe(MovableItem aa)
		{
			Dictionary<string, string> dictionary = new Dictionary<string, string>();
			dictionary.Add(StringTable.CCG(), aa.VehicleBrand);
			dictionary.Add(StringTable.CCg(), aa.VehicleModel);
			dictionary.Add(StringTable.CCH(), aa.MadeYear);
			dictionary.Add(StringTable.CCh(), aa.Color);
			// ItemType is compared ordinally against three values, with null counting as empty.
			// Matching types get one number field under its own label; all others get number,
			// passport and registration fields.
			if (string.Compare(aa.ItemType ?? string.Empty, StringTable.rA(), StringComparison.Ordinal) == 0 ||
				string.Compare(aa.ItemType ?? string.Empty, StringTable.awK(), StringComparison.Ordinal) == 0 ||
				string.Compare(aa.ItemType ?? string.Empty, StringTable.Bpn(), StringComparison.Ordinal) == 0)
			{
				dictionary.Add(StringTable.CCI(), aa.VehicleNumber);
			}
			else
			{
				dictionary.Add(StringTable.CCi(), aa.VehicleNumber);
				dictionary.Add(StringTable.CCJ(), aa.VehiclePassport);
				dictionary.Add(StringTable.CCj(), aa.GosRegNumber);
			}
			dictionary.Add(StringTable.CCK(), aa.ManufacturerContry);
			dictionary.Add(StringTable.CCk(), aa.EngineModel);
			dictionary.Add(StringTable.CCL(), aa.EngineType);
			dictionary.Add(StringTable.CCl(), aa.EngineNumber);
			dictionary.Add(StringTable.CCM(), aa.EnginePower);
			dictionary.Add(StringTable.CCm(), aa.EngineVolume);
			dictionary.Add(StringTable.CCN(), aa.ChassisNumber);
			dictionary.Add(StringTable.CCn(), aa.BodyNumber);
			dictionary.Add(StringTable.CCO(), aa.EcologicalClass);
			dictionary.Add(StringTable.CCo(), aa.MaxMassa + StringTable.CCP());
			dictionary.Add(StringTable.CCp(), aa.Massa + StringTable.CCP());
			dictionary.Add(StringTable.CCQ(), aa.ManufacturerOrganization);
			return this.JoinDetails(aa.Name, dictionary, StringTable.d()) + this.SaleSuffix(aa);
		}

		private string Describe(AccountItem aa)
		{
			List<string> list = new List<string>();
			string result;
			// Subgroup 0 lists account number, name and description. Other subgroups describe a
			// balance and return an empty string, suffixes included, when the balance is missing,
			// so WriteSection leaves that item out.
			if (aa.AccountItemSubGroup == 0)
			{
				// Cleaned values are written back onto the item, so repeat calls see fields that
				// are already trimmed.
				aa.AccountNumber = this.Clean(aa.AccountNumber);
				// An account number equal to this table text is left out of the line.
				if (!string.IsNullOrEmpty(aa.AccountNumber) && string.Compare(aa.AccountNumber, StringTable.BPV(), StringComparison.Ordinal) != 0)
				{
					list.Add(StringTable.CCq() + aa.AccountNumber);
				}
				aa.Name = this.Clean(aa.Name);
				if (!string.IsNullOrEmpty(aa.Name))
				{
					list.Add(aa.Name);
				}
				aa.Description = this.Clean(aa.Description);
				if (!string.IsNullOrEmpty(aa.Description))
				{
					list.Add(aa.Description);
				}
				result = string.Join(StringTable.LocalText487(), list) + this.ExclusionSuffix(aa);
			}
			else
			{
				aa.Balance = this.Clean(aa.Balance);
				if (!string.IsNullOrEmpty(aa.Balance))
				{
					list.Add(StringTable.CCR() + aa.Balance);
				}
				else
				{
					return string.Empty;
				}
				aa.CurrencyName = this.Clean(aa.CurrencyName);
				if (!string.IsNullOrEmpty(aa.CurrencyName))
				{
					list.Add(aa.CurrencyName);
				}
				// Balance and currency are joined with a different separator from the subgroup 0
				// parts.
				result = string.Join(StringTable.d(), list) + this.ExclusionSuffix(aa);
			}
			return result;
		}

		private string Describe(SharesItem aa)
		{
			List<string> list = new List<string>();
			string text = this.Clean(aa.GetFormIncorporationText());
			if (!string.IsNullOrEmpty(text))
			{
				list.Add(text);
			}
			string text2 = this.Clean(aa.Name);
			string text3 = this.Clean(aa.ShortName);
			// When both names are present the line shows the name plus the formatted short name;
			// otherwise it shows whichever one is present.
			if (!string.IsNullOrEmpty(text2) && !string.IsNullOrEmpty(text3))
			{
				list.Add(text2 + string.Format(StringTable.BIU(), text3));
			}
			else if (!string.IsNullOrEmpty(text3))
			{
				list.Add(text3);
			}
			else if (!string.IsNullOrEmpty(text2))
			{
				list.Add(text2);
			}
			Dictionary<string, string> dictionary = new Dictionary<string, string>();
			dictionary.Add(StringTable.CCr(), aa.INN);
			dictionary.Add(StringTable.CCS(), aa.Address?.FullAddress);
			// The unit text is added after cleaning, so it is present even when the sum is empty
			// unless JoinDetails filters the combined value.
			dictionary.Add(StringTable.CCs(), this.Clean(aa.CapitalSum) + StringTable.aGh());
			dictionary.Add(StringTable.CCT(), aa.ProportionPortion);
			dictionary.Add(StringTable.CCt(), this.Clean(aa.ProportionNominal) + StringTable.aGh());
			dictionary.Add(StringTable.CCU(), aa.ProportionStock);
			// The name parts become the head passed to JoinDetails, so they lead the line before
			// the detail pairs.
			return this.JoinDetails(string.Join(StringTable.LocalText487(), list), dictionary, StringTable.d()) + this.SaleSuffix(aa);
		}

		private string Describe(OtherSecuritiesItem aa)
		{
			Dictionary<string, string> dictionary = new Dictionary<string, string>();
			dictionary.Add(StringTable.CCu(), aa.PersonReleasedSecurity);
			dictionary.Add(StringTable.CCV(), this.Clean(aa.Nominal) + StringTable.aGh());
			dictionary.Add(StringTable.CCv(), aa.Total);
			return this.JoinDetails(aa.Name, dictionary, StringTable.d()) + this.SaleSuffix(aa);
		}

		private string Describe(ValueableItem aa)
		{
			List<string> list = new List<string>();
			aa.Name = this.Clean(aa.Name);
			if (!string.IsNullOrEmpty(aa.Name))
			{
				list.Add(aa.Name);
			}
			string text = string.Empty;
			// Items stored at a location show the address. Others show the credit institution,
			// combined with the requisite only when both are present.
			if (aa.StorageType == global::OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization.TypesOfProperty.Location)
			{
				text = this.Clean(aa.StorageAddress?.FullAddress);
			}
			else
			{
				text = this.Clean(aa.StorageCreditInstitution);
				if (!string.IsNullOrEmpty(text) && !string.IsNullOrEmpty(aa.StorageRequisitet))
				{
					text = string.Format(StringTable.CCW(), text, aa.StorageRequisitet);
				}
			}
			if (!string.IsNullOrEmpty(text))
			{
				list.Add(string.Format(StringTable.CCw(), text));
			}
			return string.Join(StringTable.LocalText487(), list) + this.SaleSuffix(aa);
		}

		private string Describe(DebtorsDebtItem aa)
		{
			List<string> list = new List<string>();
			aa.Price = this.Clean(aa.Price);
			if (!string.IsNullOrEmpty(aa.Price))
			{
				list.Add(string.Format(StringTable.CCX(), aa.Price));
			}
			aa.Name = this.Clean(aa.Name);
			if (!string.IsNullOrEmpty(aa.Name))
			{
				list.Add(string.Format(StringTable.CCx(), aa.Name));
			}
			// Uses DebtSuffix, which derives the sale state from AccountsReceivableStatus before
			// the usual suffixes are added.
			return string.Join(StringTable.LocalText487(), list) + this.DebtSuffix(aa);
		}

		private string Describe(MeansItem aa)
		{
			return this.Clean(aa.Name) + this.SaleSuffix(aa);
		}

		private string Describe(CustomItem aa)
		{
			List<string> list = new List<string>();
			aa.Name = this.Clean(aa.Name);
			if (!string.IsNullOrEmpty(aa.Name))
			{
				list.Add(aa.Name);
			}
			// Ownership text is cleaned only for the test; the raw value is what gets formatted.
			if (!string.IsNullOrEmpty(this.Clean(aa.GetOwnershipTypeText)))
			{
				list.Add(string.Format(StringTable.CCY(), aa.GetOwnershipTypeText));
			}
			aa.Quantity = this.Clean(aa.Quantity);
			if (!string.IsNullOrEmpty(aa.Quantity))
			{
				list.Add(string.Format(StringTable.CCy(), aa.Quantity));
			}
			string result;
			// With no name, ownership or quantity the item yields an empty string without suffixes
			// and is left out of its section.
			if (list.Count == 0)
			{
				result = string.Empty;
			}
			else
			{
				result = string.Join(StringTable.LocalText487(), list) + this.SaleSuffix(aa);
			}
			return result;
		}

		private string SaleSuffix(PersonalPropertySale aa)
		{
			// Sold marker first, then the exclusion marker; each is empty when its flag is false.
			return (aa.IsSold ? StringTable.CbP() : string.Empty) + this.ExclusionSuffix(aa);
		}

		private string DebtSuffix(DebtorsDebtItem aa)
		{
			// IsSold is overwritten from the receivables status before SaleSuffix reads it, so the
			// stored flag is ignored for debts. The resulting marker order is not-included, sold,
			// excluded.
			aa.IsSold = (aa.AccountsReceivableStatus == AccountsReceivableStatuses.Sold);
			return (aa.NotIncluded ? StringTable.Cbp() : string.Empty) + this.SaleSuffix(aa);
		}

		private string ExclusionSuffix(BasePropertyItem aa)
		{
			string text;
			if (aa.IsExcluded)
			{
				text = StringTable.CCZ();
			}
			else
			{
				text = string.Empty;
			}
			return text;
		}
	}
}
