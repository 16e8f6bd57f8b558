/*
 * Reads fixed-asset rows for a creation date and turns each accepted one into a Measurement. Open
 * stores both the creation date and the source's Created date. It rejects a creation date later
 * than Modified and sets up the reader, throwing if the date query fails. It then positions a
 * range iterator and wraps the source in an ObjectWrapper. SeekRow advances through the base
 * implementation and keeps only entries whose date label passes a date test. Build reads that
 * entry into a Measurement and then may replace its amounts with reader values.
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
    public class FixedAssetsSection : RecordReaderBase
    {
        
        /// <summary>
        /// Фиксированный номер строки для выполняемых документом выборок 
        /// </summary>
        private const int RowNumber = 1;
        private const string AttributeName = "ОсновныеСредства";
        /// <summary>
        /// The source's Created date. It is accepted as a match in SeekRow and replaced by a second
        /// date label in Build.
        /// </summary>
        private System.DateTime lastUpdate;

        /// <summary>
        /// Converter fed a label value in Build, after which Footer and Average read from the
        /// converted data.
        /// </summary>
        private IFieldSet fields;

        private ITextSettings a_analit_iter;
        

        public FixedAssetsSection() : base()
        {
        }
        public override void Open(System.DateTime a_creation_date, IRangeSource a_tree_obj)
        {
            this.lastDate = a_creation_date;
            this.lastUpdate = a_tree_obj.Created();

            if (System.DateTime.Compare(this.lastDate, a_tree_obj.Modified()) > 0)
            {
                throw new DataException(StringTable.dNf());
            }
            
            this.reader = a_tree_obj.Worksheets();
            this.reader.b(StringTable.dNJ());
            // A false result means the date query could not be set up, and no section can be read
            // without it.
            if (!this.reader.A(this.lastDate, this.lastDate, StringTable.dNj()))
            {
                throw new System.InvalidOperationException(StringTable.GetString23479());
            }
            this.reader.A(1, StringTable.BFQ());
            this.a_analit_iter = a_tree_obj.Range(StringTable.dNk());

            this.a_analit_iter.Enable(false);
            this.a_analit_iter.Round(this.lastDate, true);
            this.fields = new ObjectWrapper(a_tree_obj);
        }

        /// <summary>
        /// Accepts an entry dated on or after the creation date, or exactly on the Created date.
        /// For example, an entry one day before the creation date is skipped unless that day equals
        /// Created. The cast requires the label to hold a boxed DateTime; any other value throws
        /// InvalidCastException.
        /// </summary>
        protected override bool SeekRow(ITextSettings a_job_date_iter)
        {
            while (base.SeekRow(a_job_date_iter))
            {
                System.DateTime obj_acceptdt = (System.DateTime)this.a_analit_iter.Label(StringTable.dNL());
                {
                    if (System.DateTime.Compare(obj_acceptdt, this.lastDate) >= 0 || System.DateTime.Compare(obj_acceptdt, lastUpdate) == 0)
                    {
                        return true;
                    }
                }
            }
            return false;
        }
        public override IRecordSource Build()
        {
            if (!this.SeekRow(this.a_analit_iter))
            {
                return null;
            }
            Measurement section = new Measurement();
            ((RecordBase)section).Path(this.a_analit_iter.Text());
            section.Exists(this.a_analit_iter.Tag());
            section.MeasuredOn((System.DateTime)this.a_analit_iter.Label(StringTable.dNl()));
            // When the first date equals the Created date, it is replaced by the date under a
            // second label.
            if (section.MeasuredOn() == lastUpdate)
            {
                section.MeasuredOn((System.DateTime)this.a_analit_iter.Label(StringTable.dNM()));
            }
            ((IValueConverter2)this.fields).Convert(this.a_analit_iter.Label(StringTable.BFQ()));
            section.Path(this.fields.Footer().ToString());
            section.SheetNumber((int)this.fields.Average());
            ((RecordBase)section).Amount((double)this.a_analit_iter.Label(StringTable.dNm()));
            section.Note(StringTable.dNt());

            // Both lookups must succeed for the subtraction to happen. The second line binds to
            // Measurement.Amount, which writes Volume, so a reader value of 100 and a remainder of
            // 30 give Volume 70.
            if (this.reader.a(RowNumber, StringTable.aLf()))
            {
                ((RecordBase)section).Amount(this.reader.o());
                if (this.reader.a(RowNumber, StringTable.aLk()))
                {
                    double remains = this.reader.P();
                    {
                        section.Amount(section.Amount() - remains);
                    }
                }
            }
            return section;
        }
    }
}
