/*
 * Builds the choice lists for a record editor from the asset categories of the group loaded by the
 * owner Guid. GetCategories returns a flat list in which each selected top-level category is
 * followed by its child categories, indented by five spaces. Each item keeps the category Id as
 * its primary value and the category row as its secondary value. GetSubcategories reads that row
 * back from a chosen item, asks the repository which property categories it permits, and lists
 * them under their EnumTitles titles.
 */
using App.Core2;
using App.Data4;
using App.Forms3;
using App.Import2;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Adapters
{
	[ComVisible(true)]
	public class LineItemProvider : RecordEditor
	{
		private Guid ownerId;

		[SpecialName]
		public Guid GetOwnerId()
		{
			return ownerId;
		}

		[SpecialName]
		public void SetOwnerId(Guid value)
		{
			ownerId = value;
		}

		public LineItemProvider(Guid id)
		{
			SetOwnerId(id);
		}

		protected override object[] GetCategories()
		{
			List<SettingsStore> list = new List<SettingsStore>();
			ItemGroup group = BalanceRepository.LoadById(GetOwnerId(), null);
			// The filter is built from a column name and the Guids of the DebtorsDebt, CashAssets
			// and ValueAddedTax groups; the format string decides how they are applied.
			string value = string.Format(StringTable.CategoryFilterFormat(), StringTable.CategoryFilterColumn(), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax));
			DataRow[] array = group.AssetCategories.Select(value, StringTable.CategorySortOrder());
			for (int i = 0; i < array.Length; i = checked(i + 1))
			{
				ItemGroup.AssetCategoryRow category = (ItemGroup.AssetCategoryRow)array[i];
				SettingsStore item = new SettingsStore(category.Name);
				item.WritePrimary(category.Id);
				item.WriteSecondary(category);
				list.Add(item);
				// value is reused for each parent, now filtering on that category's Id to find its
				// children.
				value = string.Format(StringTable.ChildCategoryFilterFormat(), category.Id);
				DataRow[] array2 = group.AssetCategories.Select(value, StringTable.ChildCategorySortOrder());
				for (int j = 0; j < array2.Length; j = checked(j + 1))
				{
					ItemGroup.AssetCategoryRow child = (ItemGroup.AssetCategoryRow)array2[j];
					string text = new string(' ', 5) + child.Name;
					SettingsStore childItem = new SettingsStore(text);
					childItem.WritePrimary(child.Id);
					childItem.WriteSecondary(child);
					list.Add(childItem);
				}
			}
			return list.ToArray();
		}

		protected override object[] GetSubcategories(object category)
		{
			RecordHelper.PropertyCategory[] array = BalanceRepository.GetPermittedTypes((ItemGroup.AssetCategoryRow)((SettingsStore)category).ReadSecondary());
			List<SettingsStore> list = new List<SettingsStore>();
			RecordHelper.PropertyCategory[] array2 = array;
			for (int i = 0; i < array2.Length; i = checked(i + 1))
			{
				RecordHelper.PropertyCategory obj = array2[i];
				string title = EnumTitles.GetTitle(obj);
				SettingsStore item = new SettingsStore(title);
				item.WriteSecondary(obj);
				list.Add(item);
			}
			return list.ToArray();
		}
	}
}
