/*
 * A single-row reader. Open runs the date query for the creation date; unlike the other sections,
 * it does not check the source's Modified date. SeekRow only reports reader.q() and applies no
 * filter. Build fills an EmptyRow with fixed string-table values and the amount from the reader.
 */
using System;
using App.Csv;
using App.Access;
using App.Resources;
using Contracts;

namespace App.Adapters2
{
	[System.Runtime.InteropServices.ComVisible(true)]
    public class HeaderSection : RecordReaderBase
    {
        public HeaderSection()
        {
        }

        public override void Open(System.DateTime creationDate, IRangeSource a_tree_obj)
        {
            this.lastDate = creationDate;
            this.reader = a_tree_obj.Worksheets();
            this.reader.A(creationDate, creationDate, StringTable.awA());
            this.reader.p();
        }

        public override IRecordSource Build()
        {
            if (!this.SeekRow(null))
            {
                return null;
            }
            EmptyRow storemanlist = new EmptyRow();
            storemanlist.Exists(StringTable.dHN());
            storemanlist.Amount(this.reader.o());
            storemanlist.Path(StringTable.ao());
            storemanlist.Note(StringTable.dNt());
            return storemanlist;
        }

        /// <summary>
        /// Ignores its argument and performs no filtering.
        /// </summary>
        protected override bool SeekRow(ITextSettings a_job_date_iter)
        {
            return this.reader.q();
        }
    }
}
