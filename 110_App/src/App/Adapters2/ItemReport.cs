/*
 * Turns each worksheet row whose location the range accepts into one GroupRow. Open rejects a
 * creation date later than Modified and creates two converters over the source. It then positions
 * the range at the date and sets up the reader. Build runs SeekRow, fills a new ReportHeader from
 * the range and an ItemDetails from the converted details handle, and links both to the row. It
 * then walks the remaining reader rows, scaling each amount by two factors read for the creation
 * date.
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
    public class ItemReport : RecordReaderBase
    {
        private ITextSettings a_tailor_iter;
        /// <summary>
        /// Replaced with a new ReportHeader on every Build, so each GroupRow links its own header
        /// and earlier rows are not changed later.
        /// </summary>
        private ReportHeader a_tailor_info;
        /// <summary>
        /// Converter over the source; Convert loads it from a range label before its Tag and Labels
        /// are read.
        /// </summary>
        private ITextSettings a_techemp_iter;
        /// <summary>
        /// Created on the first qualifying row and then reused for later rows and later Build
        /// calls.
        /// </summary>
        private ITextSettings a_analit_iter;
        /// <summary>
        /// Дата формирования документа
        /// </summary>
        private System.DateTime a_creation_date;
        private IRangeSource a_tree_obj;
        private IFieldSet a_job_qty_int;
        
        public ItemReport()
        {
        }

        public override void Open(System.DateTime creationDate, IRangeSource a_tree_obj)
        {
            this.lastDate = creationDate;
            if (System.DateTime.Compare(this.lastDate, a_tree_obj.Modified()) > 0)
            {
                throw new DataException(StringTable.dNf());
            }
            this.a_creation_date = creationDate;
            this.a_tree_obj = a_tree_obj;
            this.a_job_qty_int = new ObjectWrapper(a_tree_obj);
            this.a_techemp_iter = new ObjectHandle(this.a_tree_obj);
            this.a_tailor_iter = a_tree_obj.Range(StringTable.dFD());
            this.a_tailor_iter.Enable(false);
            this.a_tailor_iter.Round(creationDate, true);
            
            this.reader = a_tree_obj.Worksheets();
			this.reader.b(StringTable.dNO());
			this.reader.a(creationDate, creationDate);
			this.reader.A(1, StringTable.BFQ());
        }

        public override IRecordSource Build()
        {
            if (!this.SeekRow(null))
            {
                return null;
            }
            GroupRow section = null;
            this.a_tailor_info = new ReportHeader();
            this.a_tailor_info.Number(this.a_tailor_iter.Tag());
            this.a_tailor_info.Description(this.a_tailor_iter.Text());
            this.a_tailor_info.Customer(this.a_tailor_iter.Label(StringTable.BiM()).ToString());
            ((IValueConverter2)this.a_techemp_iter).Convert(this.a_tailor_iter.Label(StringTable.dFx()));
            ItemDetails a_timekeep_id = new ItemDetails();
            a_timekeep_id.Name(this.a_techemp_iter.Tag());
            a_timekeep_id.Unit(this.a_techemp_iter.Text());
            a_timekeep_id.Quantity(this.a_techemp_iter.Label(StringTable.BCx()).ToString());
            a_timekeep_id.Price(this.a_techemp_iter.Label(StringTable.dFl()).ToString());
            a_timekeep_id.Total(this.a_techemp_iter.Label(StringTable.dFM()).ToString());
            this.a_tailor_info.Details(a_timekeep_id);
            section = new GroupRow();
            ((RecordBase)section).Exists(System.String.Format(StringTable.dNo(), this.a_tailor_info.Customer(), this.a_tailor_info.GetOwner().Title()));
            ((IValueConverter2)this.a_job_qty_int).Convert(this.a_tailor_iter.Label(StringTable.dNP()));
            section.Exists(this.a_job_qty_int.Footer());
            // Group rows from this reader use Percent100, while TitleSection uses Fit.
            section.GroupKey(ZoomLevel.Percent100);
            section.GroupItem(this.a_tailor_info);
            section.Note(StringTable.dNt());
            this.reader.p();

            while (this.reader.q())
            {
                // When both checks pass, the amount is scaled: the reader value is multiplied by
                // the first factor and divided by the second. For example, 10 with factors 3 and 2
                // gives 10 × 3 / 2 = 15.
                if (this.reader.Q() && this.reader.r())
                {
                    if (this.a_analit_iter == null)
                    {
                        this.a_analit_iter = new ObjectHandle(this.a_tree_obj);
                    }
                    section.Path(this.a_analit_iter.Tag());
                    // Both factors are read for the creation date, and each label must hold an
                    // ITextSettings whose Stamp result casts to double.
                    double a_work_metr = (double)((ITextSettings)this.a_analit_iter.Label(StringTable.dNp())).Stamp(this.a_creation_date);
                    double a_norm_val = (double)((ITextSettings)this.a_analit_iter.Label(StringTable.dNQ())).Stamp(this.a_creation_date);
                    ((RecordBase)section).Amount(this.reader.o());
                    ((RecordBase)section).Amount(section.Amount() * a_work_metr);
                    // Division of doubles does not throw, so a zero second value is skipped
                    // and the amount is left undivided.
                    try
                    {
                        if (a_norm_val != 0)
                            ((RecordBase)section).Amount(section.Amount() / a_norm_val);
                    }
                    catch
                    {
                    }
                }
                else
                {
                    ((RecordBase)section).Amount(this.reader.o());
                }
            }
            return section;
        }
        
        /// <summary>
        /// Ignores its argument and stops when reader.a(1) returns false.
        /// </summary>
        protected override bool SeekRow(ITextSettings a_job_date_iter)
		{
			while (this.reader.a(1))
			{
				if (this.a_tailor_iter.Truncate(this.reader.R().Location(), 0))
				{
					return true;
				}
			}
			return false;
		}
    }
}
