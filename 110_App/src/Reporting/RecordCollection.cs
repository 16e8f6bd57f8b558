/*
 * Loads the document headers of one entry when constructed and keeps a snapshot for each header
 * whose totals show a nonzero start or end year; lookups search only that filtered list.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using App.Resources;
using CreditorRegistry;
using DataAccess;

namespace Reporting
{
	[ComVisible(true)]
	public class RecordCollection
	{
		private Guid entryKey;

		private DateTime asOfDate;

		private RecordTable table;

		private Guid filterKey;

		private List<DocumentSnapshot> records;

		public List<DocumentSnapshot> Records
		{
			get
			{
				return this.records;
			}
		}

		/// <summary>
		/// Loading runs here, so the list is complete once construction returns; the optional
		/// transaction reaches the table load and every snapshot.
		/// </summary>
		public RecordCollection(Guid entryKey, DateTime asOfDate, Guid filterKey = default(Guid), IDbTransaction transaction = null)
		{
			this.entryKey = entryKey;
			this.asOfDate = asOfDate;
			this.filterKey = filterKey;
			this.Load(transaction);
		}

		public DocumentSnapshot FindRecord(Guid key)
		{
			// Returns null when no kept snapshot matches, including headers dropped by the year
			// check.
			return this.records.FirstOrDefault((DocumentSnapshot record) => record.HeaderId == key);
		}

		private void Load(IDbTransaction transaction = null)
		{
			this.records = new List<DocumentSnapshot>();
			this.table = EntryStore.LoadByKeyTx(this.entryKey, transaction);
			// DataTable.Select takes a filter and a sort expression, so kept records follow that
			// order.
			DataRow[] array = this.table.A.Select(StringTable.ao(), StringTable.aZw());
			for (int i = 0; i < array.Length; i++)
			{
				RecordTable.DocumentHeader header = (RecordTable.DocumentHeader)array[i];
				DocumentSnapshot item = new DocumentSnapshot(header, this.asOfDate, this.filterKey, this.entryKey, transaction);
				TotalsSummary totals = item.BuildTotals();
				// Totals with StartYear 0 and EndYear 0 drop the snapshot; 0 and 5 would keep it.
				if (totals.StartYear != 0 || totals.EndYear != 0)
				{
					this.Records.Add(item);
				}
			}
		}
	}
}
