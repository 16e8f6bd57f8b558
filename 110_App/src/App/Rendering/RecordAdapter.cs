/*
 * Adapts a debtor row to the text record interface. The constructor stamps the row with the given
 * Guid and resets fee, flag, code, name, balance and status, setting Sequence to 1. The accessors
 * then map straight onto columns, often under other names: both name pairs use City, amount uses
 * Balance, limit uses Principal and expiry uses CreatedDate. Comment uses Code, source uses Name,
 * reference uses Notes and IsRequired uses IsPrinted.
 */
using App.Commit;
using App.Core2;
using App.Resources;
using CreditorRegistry;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Rendering
{
	[ComVisible(true)]
	public class RecordAdapter : ITextRecord
	{
		protected DebtorsDataSet.DebtorsRow Record;

		protected Guid RecordId;

		public System.Type GetErrorCount()
		{
			return GetType();
		}

		public RecordAdapter(DebtorsDataSet.DebtorsRow record, Guid recordId)
		{
			Record = record;
			RecordId = recordId;
			ApplyDefaults(Record);
		}

		protected void ApplyDefaults(DebtorsDataSet.DebtorsRow row)
		{
			row.ReferenceId = RecordId;
			row.Fee = 0.0;
			row.IsFlagged = false;
			row.Sequence = 1L;
			row.Code = string.Empty;
			row.Name = string.Empty;
			row.Balance = 0.0;
			row.Status = 0;
		}

		public void Attach(INode node)
		{
		}

		public void Accept(INode node)
		{
		}

		[SpecialName]
		public string Name3()
		{
			return Record.City;
		}

		[SpecialName]
		public void Name4(string value)
		{
			Record.City = value;
		}

		[SpecialName]
		public string Name()
		{
			return Record.City;
		}

		[SpecialName]
		public void Name(string value)
		{
			Record.City = value;
		}

		[SpecialName]
		public string GetNotes()
		{
			// Notes are not kept on this row: the getter returns an empty string and the setter
			// discards its input.
			return string.Empty;
		}

		[SpecialName]
		public void SetNotes(string value)
		{
		}

		[SpecialName]
		public int GetCount()
		{
			// checked makes a Sequence outside the int range throw an OverflowException.
			return checked((int)Record.Sequence);
		}

		[SpecialName]
		public void SetCount(int value)
		{
			Record.Sequence = value;
		}

		[SpecialName]
		public double GetAmount()
		{
			return Record.Balance;
		}

		[SpecialName]
		public void SetAmount(double value)
		{
			Record.Balance = value;
		}

		[SpecialName]
		public double GetLimit()
		{
			return Record.Principal;
		}

		[SpecialName]
		public void SetLimit(double value)
		{
			Record.Principal = value;
		}

		[SpecialName]
		public DateTime? GetExpiry()
		{
			return Record.CreatedDate;
		}

		[SpecialName]
		public void SetExpiry(DateTime? value)
		{
			// A null value leaves CreatedDate unchanged.
			if (value.HasValue)
			{
				Record.CreatedDate = value.Value;
			}
		}

		[SpecialName]
		public string GetComment()
		{
			return Record.Code;
		}

		[SpecialName]
		public void SetComment(string value)
		{
			// A null value is stored as an empty Code.
			if (value == null)
			{
				Record.Code = string.Empty;
			}
			else
			{
				Record.Code = value;
			}
		}

		[SpecialName]
		public string GetSource()
		{
			return Record.Name;
		}

		[SpecialName]
		public void SetSource(string value)
		{
			// Null or empty input stores the default source name from the string table instead.
			if (string.IsNullOrEmpty(value))
			{
				Record.Name = StringTable.DefaultSourceName();
			}
			else
			{
				Record.Name = value;
			}
		}

		[SpecialName]
		public string GetReference()
		{
			return Record.Notes;
		}

		[SpecialName]
		public void SetReference(string value)
		{
			Record.Notes = value;
		}

		[SpecialName]
		public bool GetIsRequired()
		{
			return Record.IsPrinted;
		}

		[SpecialName]
		public void SetIsRequired(bool value)
		{
			Record.IsPrinted = value;
		}
	}
}
