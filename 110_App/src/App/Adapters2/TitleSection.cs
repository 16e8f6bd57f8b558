/*
 * A single-row reader like HeaderSection. It runs the date query without checking Modified, and
 * SeekRow returns reader.q() unfiltered. Build produces a GroupRow with fixed string-table values,
 * the reader amount, no linked entry and ZoomLevel.Fit.
 */
using System;
using App.Csv;
using App.Access;
using App.Resources;
using Contracts;


namespace App.Adapters2
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class TitleSection : RecordReaderBase
	{
		public TitleSection() : base()
		{
		}
		
		public override void  Open(System.DateTime creationDate, IRangeSource a_tree_obj)
		{
			this.lastDate = creationDate;
			
			this.reader = a_tree_obj.Worksheets();
			this.reader.A(creationDate, creationDate, StringTable.aXt());
			this.reader.p();
		}
		
		public override IRecordSource Build()
		{
			if (!this.SeekRow(null))
			{
				return null;
			}
			
			GroupRow section = new GroupRow();
			((RecordBase)section).Exists(StringTable.dNq());
			((RecordBase)section).Amount(this.reader.o());
			// This line sets GroupRow's own field, which GroupName returns. The cast on the next
			// line sets the base path.
			section.Path(StringTable.CachedString993());
			((RecordBase)section).Path(StringTable.ao());
			// Title rows link no entry, so GetLinkedEntry returns null for them.
			section.GroupItem(null);
			section.GroupKey(ZoomLevel.Fit);
			section.Note(StringTable.dNt());
			return section;
		}
		
		protected override bool SeekRow(ITextSettings job_date_iter)
		{
			return this.reader.q();
		}
	}
}
