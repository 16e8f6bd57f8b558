/*
 * Wraps one item list row as an address writer. The constructor stamps the row with the given Guid
 * and resets its notes, measurements, ratio, flag, score and tag; the accessors then read and
 * write the row directly. Both name accessor pairs map to the same Name column. Attach and Accept
 * do nothing, and GetErrorCount returns the runtime type.
 */
using App.Adapters2;
using App.Core2;
using CreditorRegistry;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Commit
{
	[ComVisible(true)]
	public class RecordBase : IAddressWriter
	{
		protected DebtAccount.ItemListRow Record;

		protected Guid RecordId;

		public System.Type GetErrorCount()
		{
			return GetType();
		}

		public RecordBase(DebtAccount.ItemListRow record, Guid recordId)
		{
			Record = record;
			RecordId = recordId;
			ApplyDefaults(Record);
		}

		protected void ApplyDefaults(DebtAccount.ItemListRow row)
		{
			row.ReferenceId = RecordId;
			row.Notes = string.Empty;
			row.Width = 0.0;
			row.Depth = 0.0;
			row.Height = 0.0;
			row.Ratio = 0.0;
			row.HasDetails = false;
			row.Score = 0.0;
			row.Tag = 0;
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
			return Record.Name;
		}

		[SpecialName]
		public void Name4(string value)
		{
			Record.Name = value;
		}

		[SpecialName]
		public string Name()
		{
			return Record.Name;
		}

		[SpecialName]
		public void Name(string value)
		{
			Record.Name = value;
		}

		[SpecialName]
		public string GetNotes()
		{
			return Record.Notes;
		}

		[SpecialName]
		public void SetNotes(string value)
		{
			// A null value is stored as an empty string rather than null.
			if (value == null)
			{
				Record.Notes = string.Empty;
			}
			else
			{
				Record.Notes = value;
			}
		}

		[SpecialName]
		public int GetCount()
		{
			return checked((int)Record.Sequence);
		}

		[SpecialName]
		public void SetCount(int value)
		{
			try
			{
				// Convert.ToInt16 throws for values outside -32768 to 32767; the exception is
				// swallowed, so Sequence keeps its previous value, and 40000 leaves it unchanged.
				Record.Sequence = Convert.ToInt16(value);
			}
			catch (Exception)
			{
			}
		}
	}
}
