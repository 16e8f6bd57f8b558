/*
 * Reads one materials item per Build into a Document2. Open rejects a creation date later than
 * Modified and positions the items range at that date, passing false where other sections pass
 * true. It creates a details converter and sets up the reader, throwing if the date query fails.
 * Build uses the inherited SeekRow on the items range. It fills code, name and a formatted note,
 * loads details from an items label, and then walks the reader rows, setting Amount and, under a
 * condition, Quantity.
 */
using System;
using App.Csv;
using App.Access;
using App.Processing;
using App.Resources;
using Contracts;

namespace App.Adapters2
{
	[System.Runtime.InteropServices.ComVisible(true)]
    public class MaterialsCalculation : RecordReaderBase
	{
		private const string AttributeName = "Материалы";
		
		private ITextSettings items;
        private ITextSettings details;

        public MaterialsCalculation() : base()
		{
		}
		public override void  Open(System.DateTime creationDate, IRangeSource a_tree_obj)
		{
			this.lastDate = creationDate;
			
			
			if (System.DateTime.Compare(this.lastDate, a_tree_obj.Modified()) > 0)
			{
				throw new DataException(StringTable.dNf());
			}
			
			this.items = a_tree_obj.Range(StringTable.dNr());
			this.items.Enable(false);
			this.items.Round(this.lastDate, false);
			
			this.details = new ObjectHandle(a_tree_obj);
			
			this.reader = a_tree_obj.Worksheets();
            this.reader.A(StringTable.BIb(), StringTable.ao(), 1, false);

            if (!this.reader.A(this.lastDate, this.lastDate, StringTable.aWK()))
			{
				throw new System.InvalidOperationException(StringTable.GetString23479());
			}
            this.reader.A(1, StringTable.BFQ());
		}
		
		public override IRecordSource Build()
		{
			if (!this.SeekRow(this.items))
			{
				return null;
			}
			
			Document2 storemanlist = new Document2();
			storemanlist.Exists(this.items.Tag());
			((RecordBase)storemanlist).Path(this.items.Text());
			
			// Parent() is read only after Exists and Path have been set above.
			storemanlist.Note(System.String.Format(StringTable.GetString23480(), storemanlist.Parent()));
			
			((IValueConverter2)this.details).Convert(this.items.Label(StringTable.dNS()));
			storemanlist.Remove(this.details.Tag());
            // ToString throws NullReferenceException when the label is null.
            storemanlist.Label(this.details.Label(StringTable.dFr()).ToString().Trim());

            this.reader.p();
			while (this.reader.q())
			{
				((RecordBase)storemanlist).Amount(this.reader.o());
				// Quantity is set only for rows where this check holds; other rows set Amount
				// alone.
				if (this.reader.k().b())
				{
					storemanlist.Quantity(this.reader.D(StringTable.aty()));
				}
			}
			return storemanlist;
		}
    }
}
