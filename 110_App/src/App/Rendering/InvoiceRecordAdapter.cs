/*
 * Adapts an item list row to the record field interface. The constructor applies the base defaults
 * and puts the row in the fixed assets group, and each accessor maps one field onto a row column.
 * Several setters ignore empty input and mark the row: a positive ratio or a non-empty code sets
 * HasDetails, and a real modified date, created date or non-empty label sets HasHistory. The
 * object-valued setters take a SettingsStore item and copy its primary Guid into GroupId or its
 * secondary value into Tag; their getters return null.
 */
using App.Commit;
using App.Data4;
using App.Import2;
using CreditorRegistry;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Rendering
{
	[ComVisible(true)]
	public class InvoiceRecordAdapter : RecordBase, IRecordFields
	{
		public InvoiceRecordAdapter(DebtAccount.ItemListRow record, Guid recordId)
			: base(record, recordId)
		{
			Record.GroupId = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FixedAssets);
		}

		[SpecialName]
		public string GetDescription()
		{
			return Record.Description;
		}

		[SpecialName]
		public void SetDescription(string value)
		{
			Record.Description = value;
		}

		[SpecialName]
		public bool GetIsDefault()
		{
			return Record.IsDefault;
		}

		[SpecialName]
		public void SetIsDefault(bool value)
		{
			Record.IsDefault = value;
		}

		[SpecialName]
		public bool GetIsHidden()
		{
			return Record.IsHidden;
		}

		[SpecialName]
		public void SetIsHidden(bool value)
		{
			Record.IsHidden = value;
		}

		[SpecialName]
		public bool GetIsLocked()
		{
			return Record.IsLocked;
		}

		[SpecialName]
		public void SetIsLocked(bool value)
		{
			Record.IsLocked = value;
		}

		[SpecialName]
		public double GetWidth()
		{
			return Record.Width;
		}

		[SpecialName]
		public void SetWidth(double value)
		{
			Record.Width = value;
		}

		[SpecialName]
		public double GetDepth()
		{
			return Record.Depth;
		}

		[SpecialName]
		public void SetDepth(double value)
		{
			Record.Depth = value;
		}

		[SpecialName]
		public double GetHeight()
		{
			return Record.Height;
		}

		[SpecialName]
		public void SetHeight(double value)
		{
			Record.Height = value;
		}

		[SpecialName]
		public double? GetWeight()
		{
			return Record.Weight;
		}

		[SpecialName]
		public void SetRank(double? value)
		{
			// A null value leaves Weight unchanged.
			if (value.HasValue)
			{
				Record.Weight = value.Value;
			}
		}

		[SpecialName]
		public string GetCaption()
		{
			return Record.Caption;
		}

		[SpecialName]
		public void SetCaption(string value)
		{
			Record.Caption = value;
		}

		[SpecialName]
		public double GetRatio()
		{
			return Record.Ratio;
		}

		[SpecialName]
		public void SetRatio(double value)
		{
			Record.Ratio = value;
			// Nothing here clears HasDetails, so a later ratio of 0 leaves it true.
			if (value > 0.0)
			{
				Record.HasDetails = true;
			}
		}

		[SpecialName]
		public string GetCode()
		{
			return Record.Code;
		}

		[SpecialName]
		public void SetCode(string value)
		{
			if (!string.IsNullOrEmpty(value) && 0 < value.Length)
			{
				Record.Code = value;
				Record.HasDetails = true;
			}
		}

		[SpecialName]
		public DateTime? GetModifiedOn()
		{
			return Record.ModifiedOn;
		}

		[SpecialName]
		public void SetModifiedOn(DateTime? value)
		{
			// Null and DateTime.MinValue are both ignored, leaving the column and HasHistory as
			// they were.
			if (value.HasValue && DateTime.Compare(value.Value, DateTime.MinValue) > 0)
			{
				Record.ModifiedOn = value.Value;
				Record.HasHistory = true;
			}
		}

		[SpecialName]
		public DateTime? GetCreatedOn()
		{
			return Record.CreatedOn;
		}

		[SpecialName]
		public void SetCreatedOn(DateTime? value)
		{
			if (value.HasValue && DateTime.Compare(value.Value, DateTime.MinValue) > 0)
			{
				Record.CreatedOn = value.Value;
				Record.HasHistory = true;
			}
		}

		[SpecialName]
		public string GetLabel()
		{
			return Record.Label;
		}

		[SpecialName]
		public void SetLabel(string value)
		{
			if (!string.IsNullOrEmpty(value) && 0 < value.Length)
			{
				Record.Label = value;
				Record.HasHistory = true;
			}
		}

		[SpecialName]
		public object GetPayload()
		{
			return null;
		}

		[SpecialName]
		public void SetPayload(object value)
		{
		}

		[SpecialName]
		public object GetNotes2()
		{
			return null;
		}

		[SpecialName]
		public void SetNotes(object value)
		{
			// The check uses the exact type, so a subclass of SettingsStore is ignored like any
			// other object.
			if (value != null && value.GetType() == typeof(SettingsStore))
			{
				object id = ((SettingsStore)value).ReadPrimary();
				// A null primary value becomes Guid.Empty; a primary value that is not a Guid
				// makes the cast throw.
				Record.GroupId = id == null ? default(Guid) : (Guid)id;
			}
		}

		[SpecialName]
		public object GetTag()
		{
			return null;
		}

		[SpecialName]
		public void SetTag(object value)
		{
			if (value != null && value.GetType() == typeof(SettingsStore))
			{
				// Conversions.ToShort converts the stored secondary value; a value it cannot
				// convert throws.
				Record.Tag = Conversions.ToShort(((SettingsStore)value).ReadSecondary());
			}
		}

		[SpecialName]
		public int? GetRank()
		{
			return Record.Rank;
		}

		[SpecialName]
		public void SetRank(int? value)
		{
			if (value.HasValue)
			{
				// Rank is zeroed first, then the value is formatted as text and parsed as a short;
				// TryParse leaves 0 when it fails, so 40000 stores 0 while 120 stores 120.
				Record.Rank = 0;
				string text = Conversions.ToString(value.Value);
				short rank = Record.Rank;
				short.TryParse(text, out rank);
				Record.Rank = rank;
			}
		}
	}
}
