/*
 * Reads worksheet rows for a creation date and turns each accepted row into a TotalRow. Open
 * rejects a creation date later than the source's Modified date, then prepares a filtering range
 * and the worksheet reader. Build calls SeekRow, which moves the reader forward until the range
 * accepts the current content's Location and the content is not empty. Build then copies that
 * content into the row. The content field is shared: SeekRow sets it and Build reads it. Once
 * SeekRow finds no further row, Build returns null.
 */
using System;
using App.Csv;
using App.Access;
using App.Resources;
using Contracts;

namespace App.Adapters2
{
	[System.Runtime.InteropServices.ComVisible(true)]
    public class ConstructionObjectsSection : RecordReaderBase
    {
        private const int RowNumber = 1;
        private const string AttributeName = "ОбъектыСтроительства";
        
        /// <summary>
        /// Range set up in Open and used only as the acceptance filter in SeekRow.
        /// </summary>
        private ITextSettings objects;
        private IContentInfo content;

        public ConstructionObjectsSection() : base()
        {
        }

        public override void Open(System.DateTime a_creation_date, IRangeSource a_tree_obj)
        {
            this.lastDate = a_creation_date;

            // Compare returns a value above zero only when the creation date is strictly later, so
            // a date equal to Modified is accepted.
            if (System.DateTime.Compare(this.lastDate, a_tree_obj.Modified()) > 0)
            {
                throw new DataException(StringTable.dNf());
            }
            this.reader = a_tree_obj.Worksheets();

            this.objects = a_tree_obj.Range(StringTable.dNG());
            this.objects.Enable(false);
            this.objects.Round(a_creation_date, true);
            this.reader.b(StringTable.dNg());
            this.reader.A(a_creation_date, a_creation_date, StringTable.aWG());
            this.reader.A(1, StringTable.BFQ());
        }
        
        public override IRecordSource Build()
        {
            if (!this.SeekRow(null))
            {
                return null;
            }
            RecordBase storemanlist = new TotalRow();
            storemanlist.Path(this.content.Location());
            // Kind is trimmed, so surrounding whitespace from the source does not reach the row.
            storemanlist.Exists(this.content.Kind().Trim());
            storemanlist.Note(StringTable.dNt());
            this.reader.p();
            // Amount is set only when this check passes; otherwise the row keeps the TotalRow
            // default.
            if (this.reader.q())
            {
                storemanlist.Amount(this.reader.o());
            }

            return storemanlist;
        }

        /// <summary>
        /// Ignores its argument. Rows that fail the filter or are empty are skipped, not returned,
        /// and the loop ends when reader.a(1) returns false.
        /// </summary>
        protected override bool SeekRow(ITextSettings a_job_date_iter)
        {
            while (this.reader.a(1))
            {
                this.content = this.reader.R();

                if (this.objects.Truncate(this.content.Location(), 0) && !this.content.IsEmpty3())
                {
                    return true;
                }
            }
            return false;
        }
    }
}
