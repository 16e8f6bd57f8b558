/*
 * Loaders that read rows from a worksheet source into a caller-owned list and announce their
 * progress through events. ResultPublisher holds the shared list, the abort flag and the Started,
 * ItemAdded and Finished events; each Load raises Started, filters cursor rows, builds one entry
 * per accepted row, adds it and raises ItemAdded with a clone. Construction, fixed-asset and
 * detail loading first reject a source modified before the period date. The abort flag set through
 * Enabled is polled between steps, and a return on abort skips Finished. DetailLoader also builds
 * a ReportRow2 header with owner details for each entry and appends one total entry.
 */
using System;
using System.Collections;
using System.Reflection;
using log4net;
using App.Processing;
using App.Resources;
using Contracts;

namespace Contracts
{
	/// <summary>
	/// Источник записей, извещающий подписчиков о начале, добавлении записи и завершении
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ResultPublisher : System.IDisposable
	{
		/// <summary>
		/// ItemAdded receives a clone of each entry; Started and Finished bracket a complete load.
		/// </summary>
		public event ValueChangedHandler ItemAdded;
		public event IChangeHandler Started;
		public event IChangeHandler Finished;
		/// <summary>
		/// Worksheet cursor taken from the source at the start of Load and moved row by row.
		/// </summary>
		protected IWorksheetView cursor;
		/// <summary>
		/// Period date given to the constructor; used for the staleness check, the cursor's period
		/// filter and range rounding.
		/// </summary>
		protected DateTime periodStart;
		/// <summary>
		/// The list passed by ref to a loader constructor; the reference is stored, so entries
		/// added here and the clearing in Dispose both act on the caller's list.
		/// </summary>
		protected System.Collections.IList items;
		/// <summary>
		/// Abort request written through Enabled and read through Label; loaders return early when
		/// it is true.
		/// </summary>
		private bool abort;

		/// <summary>
		/// Derived constructors assign items; it stays null until they do.
		/// </summary>
		protected ResultPublisher()
		{
		}

        /// <summary>
        /// Очищает список записей
        /// </summary>
		public void Dispose()
		{
            // Clears the shared list, so the caller's list is emptied as well.
            if (this.items.Count > 0) this.items.Clear();
		}

        /// <summary>
        /// Добавляет запись в список
        /// </summary>
		protected virtual void AddEntry(IRowInfo node)
		{
            // Additions are serialised with any other code that locks the same list object.
            lock (this.items) this.items.Add(node);
		}

        /// <summary>
        /// Список записей
        /// </summary>
		public System.Collections.IList Mode
		{
			get {return items;}
		}

        /// <summary>
        /// Флаг прерывания загрузки
        /// </summary>
		public bool Label
		{
			get {return abort;}
		}

		/// <summary>
		/// Write-only partner of Label; the loaders hide it with a string getter, so the setter is
		/// reached through a ResultPublisher reference.
		/// </summary>
		public bool Enabled
		{
			set {abort = value;}
		}

        /// <summary>
        /// Вызывает событие ItemAdded с копией записи
        /// </summary>
		protected virtual void OnItemAdded(IRowInfo node)
		{
			if(ItemAdded != null)
			{
				// Subscribers get the result of node.Clone(); for the LedgerEntry types shown this
				// is a shallow memberwise copy, so later changes to the stored entry's fields do
				// not reach them.
				ItemAdded(this, new ItemEventArgs((IRowInfo) node.Clone()));
			}
		}

        /// <summary>
        /// Вызывает событие Finished
        /// </summary>
		protected virtual void OnFinished()
		{
			if(Finished != null)
			{
				Finished(this, new EventArgs());
			}
		}

        /// <summary>
        /// Вызывает событие Started
        /// </summary>
		protected virtual void OnStarted()
		{
			if(Started != null)
			{
				Started(this, new EventArgs());
			}
		}
	}
}

namespace App.Csv
{
	/// <summary>
	/// Загрузка объектов строительства
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ConstructionLoader : ResultPublisher, IDocumentEvents
	{
        private ILog log;
        private const string ConstructionObjectsName = "ОбъектыСтроительства";

        /// <summary>
        /// Derived constructors set items; this one sets only the logger and the period.
        /// </summary>
        protected ConstructionLoader(DateTime date)
        {
            log = LogManager.GetLogger(typeof(ConstructionLoader));
            periodStart = date;
        }

        public ConstructionLoader(ref IList list, DateTime date) : this(date)
        {
            items = list;
        }

        /// <summary>
        /// Hides the inherited setter with a display name; casting to ResultPublisher still reaches
        /// the abort setter.
        /// </summary>
        public new string Enabled
        {
            get { return StringTable.ConstructionLoaderName(); }
        }

        /// <summary>
        /// Считывает записи объектов строительства из источника
        /// </summary>
        public void Load(IRangeSource source)
        {
            // Compare > 0 means the period starts after the source was last modified. Example:
            // periodStart March 1 and Modified February 28 throws; equal dates pass.
            if (DateTime.Compare(periodStart, source.Modified()) > 0)
            {
                throw new ComInvocationException(StringTable.SourceOutdatedError());
            }
            // Started is raised before the first abort check, so subscribers see Started even when
            // the load returns at once.
            base.OnStarted();
            if (this.Label) return;
            cursor = source.Worksheets();
            ITextSettings objects = source.Range(StringTable.ConstructionObjectsRange());
            objects.Enable(false);
            objects.Round(periodStart, true);
            cursor.Caption(StringTable.ConstructionSheetCaption());
            cursor.Within(periodStart, periodStart, StringTable.ConstructionPeriodFilter());
            cursor.Set(1, StringTable.AccountField());
            if (this.Label) return;
            // Advances the cursor one row at a time; rows whose location fails objects.Truncate
            // produce no entry.
            while (cursor.Next(1))
            {
                IContentInfo content = cursor.Parent();
                if (objects.Truncate(content.Location(), 0))
                {
                    // DefaultEntry always reports Height 1 and a fixed Code, whatever SetCategory
                    // or SetBalance store.
                    LedgerEntry entry = new DefaultEntry();
                    try
                    {
                        // continue inside try skips the row entirely, so empty content adds
                        // nothing.
                        if (content.IsEmpty3()) continue;
                        entry.SetName(content.Location());
                        // SetName fills Key, SetCode fills Label and SetAmount fills Weight;
                        // Weight stays 0 unless the cursor reports a printed row after Margin.
                        entry.SetCode(content.Kind().Trim());
                        cursor.Margin();
                        if (cursor.IsPrinted())
                        {
                            entry.SetAmount(cursor.Bottom());
                        }
                    }
                    catch (TargetException ex)
                    {
                        // After a TargetException the entry is still added below, carrying
                        // whatever fields were set before the failure.
                        log.Error(StringTable.EntryReadError(), ex);
                    }
                    this.AddEntry(entry);
                    this.OnItemAdded(entry);
                    if (this.Label) return;
                }
            }
            log.Info(StringTable.LoadFinished());
            base.OnFinished();
        }
	}

	/// <summary>
	/// Загрузка основных средств
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class FixedAssetsLoader : ResultPublisher, IDocumentEvents
	{
        private ILog log;
        private const string FixedAssetsName = "ОсновныеСредства";
        /// <summary>
        /// Creation date of the source, read at the start of Load; a date equal to it is treated as
        /// a placeholder in the disposal and commission checks.
        /// </summary>
        private DateTime createdAt;

        protected FixedAssetsLoader(DateTime date)
        {
            log = LogManager.GetLogger(typeof(FixedAssetsLoader));
            periodStart = date;
            createdAt = DateTime.MinValue;
        }

        public FixedAssetsLoader(ref IList list, DateTime date) : this(date)
        {
            items = list;
        }

        public new string Enabled
        {
            get { return StringTable.FixedAssetsLoaderName(); }
        }

        /// <summary>
        /// Hides the inherited list property from derived classes; the public IList Mode is still
        /// reached through a ResultPublisher reference.
        /// </summary>
        protected new DateTime Mode
        {
            get { return createdAt; }
        }

        /// <summary>
        /// Считывает записи основных средств из источника
        /// </summary>
        public void Load(IRangeSource source)
        {
            // Stored before the staleness check, so it is set even when Load throws.
            createdAt = source.Created();
            if (DateTime.Compare(periodStart, source.Modified()) > 0)
            {
                throw new ComInvocationException(StringTable.SourceOutdatedError());
            }
            base.OnStarted();
            log.Debug(StringTable.FixedAssetsLoadStarted());
            if (this.Label) return;
            cursor = source.Worksheets();
            cursor.Caption(StringTable.FixedAssetsSheetCaption());
            // A failed period filter is only logged; loading continues.
            if (!cursor.Within(periodStart, periodStart, StringTable.FixedAssetsPeriodFilter()))
            {
                log.Error(StringTable.FixedAssetsFilterError());
            }
            cursor.Set(1, StringTable.AccountField());
            ITextSettings assets = source.Range(StringTable.FixedAssetsRange());
            assets.Enable(false);
            assets.Round(periodStart, true);
            IFieldSet fields = new ObjectWrapper(source);
            if (this.Label) return;
            while (cursor.Next(1))
            {
                // A fresh entry per row, even if the row is then skipped.
                FixedAssetEntry entry = new FixedAssetEntry();
                try
                {
                    if (!assets.Truncate(cursor.Parent().Location(), 0)) continue;
                    // Bold rows are skipped.
                    if (assets.IsBold()) continue;
                    DateTime disposalDate = (DateTime)assets.Label(StringTable.DisposalDateField());
                    // A row is skipped only when its disposal date precedes the period and is not
                    // the placeholder date. Example: period 2020-01-01 and disposal 2019-06-30
                    // skips the row; a disposal date equal to createdAt keeps it.
                    if (DateTime.Compare(disposalDate, periodStart) < 0 && DateTime.Compare(disposalDate, createdAt) != 0) continue;
                    ((LedgerEntry)entry).SetName(assets.Text());
                    entry.SetCode(assets.Tag());
                    entry.SetPurchaseDate((DateTime)assets.Label(StringTable.CommissionDateField()));
                    // A commission date equal to the placeholder falls back to the purchase date.
                    if (entry.GetCreatedAt() == createdAt)
                    {
                        entry.SetPurchaseDate((DateTime)assets.Label(StringTable.PurchaseDateField()));
                    }
                    ((IValueConverter2)fields).Convert(assets.Label(StringTable.AccountField()));
                    // Unlike the cast call above, this SetName is FixedAssetEntry's own and writes
                    // GetLabel, not Key.
                    entry.SetName(fields.Footer());
                    entry.SetQuantity((int)fields.Average());
                    ((LedgerEntry)entry).SetAmount((double)assets.Label(StringTable.InitialCostField()));
                    // Weight starts as the initial cost and is replaced by the balance-level
                    // amount when that row is found; the depreciation step then uses
                    // FixedAssetEntry.SetAmount, which writes GetRatio. Example: Weight 1000 and
                    // depreciation 250 give ratio 750 while Weight stays 1000.
                    if (cursor.Find(1, StringTable.BalanceLevelFilter()))
                    {
                        ((LedgerEntry)entry).SetAmount(cursor.Bottom());
                        if (cursor.Find(1, StringTable.DepreciationFilter()))
                        {
                            double depreciation = cursor.Right();
                            entry.SetAmount(entry.Weight - depreciation);
                        }
                    }
                }
                catch (Exception ex)
                {
                    log.Error(StringTable.EntryReadError(), ex);
                    // Any exception drops the row after logging, unlike the construction loader,
                    // which still adds it.
                    continue;
                }
                this.AddEntry(entry);
                this.OnItemAdded(entry);
                if (this.Label) return;
            }
            log.Debug(StringTable.LoadFinished());
            base.OnFinished();
        }
	}

	/// <summary>
	/// Загрузка итоговых сумм
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class SummaryLoader : ResultPublisher, IDocumentEvents
	{
        protected SummaryLoader(DateTime date)
        {
            periodStart = date;
        }

        public SummaryLoader(ref IList list, DateTime date) : this(date)
        {
            items = list;
        }

        public new string Enabled
        {
            get { return StringTable.SummaryLoaderName(); }
        }

        /// <summary>
        /// Считывает итоговые записи из источника
        /// </summary>
        public void Load(IRangeSource source)
        {
            // Here the abort check comes before Started, and the source date is not checked.
            if (this.Label) return;
            base.OnStarted();
            cursor = source.Worksheets();
            cursor.Within(periodStart, periodStart, StringTable.SummaryPeriodFilter());
            cursor.Margin();
            // Repeats while the cursor reports a printed row, reading Bottom into a new entry on
            // each pass; there is no abort check inside.
            while (cursor.IsPrinted())
            {
                // SimpleEntry always reports Height 0 and a fixed Code; the amount goes to Weight,
                // the summary code to Label and the default name to Key.
                SimpleEntry entry = new SimpleEntry();
                entry.SetCode(StringTable.SummaryCode());
                entry.SetAmount(cursor.Bottom());
                entry.SetName(StringTable.DefaultName());
                this.AddEntry(entry);
                this.OnItemAdded(entry);
            }
            base.OnFinished();
        }
	}

	/// <summary>
	/// Заголовок строки отчета
	/// </summary>
	internal class ReportRow2 : IHeaderInfo
	{
		/// <summary>
		/// Setter names are crossed: SetCode fills Key, SetGroup fills Code and SetTitle fills
		/// Label.
		/// </summary>
		private string key;
		private string code;
		private string label;
		/// <summary>
		/// Owner details attached through SetOwner; DetailLoader reads Title from it when building
		/// the entry code.
		/// </summary>
		private IDocumentPart body;

		public ReportRow2()
		{
		}

		public string Key
		{
			get { return key; }
		}

		public void SetCode(string value)
		{
			key = value;
		}

		public string Label
		{
			get { return label; }
		}

		public void SetTitle(string value)
		{
			label = value;
		}

		public string Code
		{
			get { return code; }
		}

		public void SetGroup(string value)
		{
			code = value;
		}

		public IDocumentPart Body
		{
			get { return body; }
		}

		public void SetOwner(IDocumentPart value)
		{
			body = value;
		}
	}

	/// <summary>
	/// Загрузка подробных записей по счетам
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class DetailLoader : ResultPublisher, IDocumentEvents
	{
        private ILog log;

        protected DetailLoader(DateTime date)
        {
            log = LogManager.GetLogger(typeof(DetailLoader));
            periodStart = date;
        }

        /// <summary>
        /// Stores the caller's list reference, as the other loaders do.
        /// </summary>
        public DetailLoader(ref IList list, DateTime date) : this(date)
        {
            items = list;
        }

        public new string Enabled
        {
            get { return StringTable.DetailLoaderName(); }
        }

        /// <summary>
        /// Считывает подробные записи и итоговую запись из источника
        /// </summary>
        public void Load(IRangeSource source)
        {
            if (DateTime.Compare(periodStart, source.Modified()) > 0)
            {
                throw new ComInvocationException(StringTable.SourceOutdatedError());
            }
            base.OnStarted();
            if (this.Label) return;
            // owner is reused for every row and repositioned by Convert; rate is created on first
            // need and then reused.
            ITextSettings owner = new ObjectHandle(source);
            ITextSettings rate = null;
            IFieldSet fields = new ObjectWrapper(source);
            ITextSettings details = source.Range(StringTable.DetailRange());
            details.Enable(false);
            details.Round(periodStart, true);
            cursor = source.Worksheets();
            cursor.Caption(StringTable.DetailSheetCaption());
            cursor.SelectPeriod(periodStart, periodStart);
            cursor.Set(1, StringTable.AccountField());
            // Cast calls go to App.Csv.LedgerEntry's setters; uncast calls go to the members
            // App.Processing.LedgerEntry declares.
            global::App.Processing.LedgerEntry entry = null;
            while (cursor.Next(1))
            {
                if (details.Truncate(cursor.Parent().Location(), 0))
                {
                    // Checked before the row is built, so an abort adds nothing further and skips
                    // the total.
                    if (this.Label) return;
                    ReportRow2 row = new ReportRow2();
                    row.SetCode(details.Tag());
                    row.SetTitle(details.Text());
                    row.SetGroup(details.Label(StringTable.GroupField()).ToString());
                    ((IValueConverter2)owner).Convert(details.Label(StringTable.OwnerField()));
                    DocumentInfo info = new DocumentInfo();
                    info.Title = owner.Tag();
                    info.Code = owner.Text();
                    info.Owner = owner.Label(StringTable.OwnerCodeField()).ToString();
                    info.Category = owner.Label(StringTable.OwnerCategoryField()).ToString();
                    info.Comment = owner.Label(StringTable.OwnerStatusField()).ToString();
                    row.SetOwner(info);
                    // The base Label becomes DetailCodeFormat applied to the group code and the
                    // owner title.
                    entry = new global::App.Processing.LedgerEntry();
                    ((LedgerEntry)entry).SetCode(string.Format(StringTable.DetailCodeFormat(), row.Code, row.Body.Title));
                    ((IValueConverter2)fields).Convert(details.Label(StringTable.DetailFooterField()));
                    entry.SetCode(fields.Footer());
                    entry.Category = Alignment.LeftAlt;
                    entry.Parent = row;
                    cursor.Margin();
                    // Each printed row overwrites Weight, so the last row read decides the value.
                    while (cursor.IsPrinted())
                    {
                        if (cursor.IsFull() && cursor.IsLocked())
                        {
                            if (rate == null)
                            {
                                rate = new ObjectHandle(source);
                            }
                            entry.SetName(rate.Tag());
                            // Numerator and denominator are read for the period date. Example:
                            // Bottom 200, numerator 3 and denominator 4 give 600 and then 150; a
                            // zero denominator gives an infinite or NaN weight, because double
                            // division does not throw.
                            double numerator = (double)((ITextSettings)rate.Label(StringTable.NumeratorField())).Stamp(periodStart);
                            double denominator = (double)((ITextSettings)rate.Label(StringTable.DenominatorField())).Stamp(periodStart);
                            ((LedgerEntry)entry).SetAmount(cursor.Bottom());
                            ((LedgerEntry)entry).SetAmount(entry.Weight * numerator);
                            try
                            {
                                ((LedgerEntry)entry).SetAmount(entry.Weight / denominator);
                            }
                            catch (Exception ex)
                            {
                                log.Error(ex.Message, ex);
                            }
                        }
                        else
                        {
                            ((LedgerEntry)entry).SetAmount(cursor.Bottom());
                        }
                    }
                    // An abort after the rows have been read drops this entry before it is added.
                    if (this.Label) return;
                    this.AddEntry(entry);
                    this.OnItemAdded(entry);
                }
            }
            // After the detail rows, the cursor is re-filtered for the total; one total entry is
            // added only if a printed row is found.
            cursor.Within(periodStart, periodStart, StringTable.TotalPeriodFilter());
            cursor.Margin();
            if (cursor.IsPrinted())
            {
                entry = new global::App.Processing.LedgerEntry();
                ((LedgerEntry)entry).SetCode(StringTable.TotalCode());
                ((LedgerEntry)entry).SetAmount(cursor.Bottom());
                entry.SetName(StringTable.CachedString993());
                ((LedgerEntry)entry).SetName(StringTable.DefaultName());
                // The total entry has no header row and uses Alignment.Left, where detail entries
                // use LeftAlt.
                entry.Parent = null;
                entry.Category = Alignment.Left;
                this.AddEntry(entry);
                this.OnItemAdded(entry);
            }
            // Finished is raised only when the load ran to the end without an abort return.
            base.OnFinished();
        }
	}
}
