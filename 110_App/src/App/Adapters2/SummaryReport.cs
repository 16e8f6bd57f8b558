/*
 * Wizard page that plugs a SummarySettings document into the WizardForm machinery, supplying
 * SummaryRowFactory rows and the SummaryFactory column resolver alongside the standard navigator,
 * scroll host, export panel and CollectionSource output. SummaryReportFactory constructs it with
 * report settings and then calls LoadFrom. LoadFrom sets the base editor and then the active data.
 * SetSource builds ItemSource from that data and the editor's layout, so it relies on the editor
 * already being set.
 */
using System.Collections.Generic;
using App.Formats2;
using App.Forms3;
using App.Import2;
using App.Items;
using App.Processing;

namespace App.Adapters2
{
    public class SummaryReport : WizardForm
    {
        private SummarySettings settings = new SummarySettings();
        private IRecordMapper document;
        public override void Document(IRecordMapper aa)
        {
            this.document = aa;
        }

        public override IRecordMapper Document()
        {
            return this.document;
        }

        protected override SettingsEditor CreateSelector()
        {
            SettingsEditor ab = new SettingsEditor(this.settings);
            return ab;
        }
        
        protected override Document2 GetDocument()
        {
            return this.settings;
        }

        protected override void SetDocument(Document2 aa)
        {
            // A document that is not a SummarySettings leaves settings null after this as cast.
            this.settings = aa as SummarySettings;
        }

        protected override RecordBrowser CreateNavigator()
        {
            RecordBrowser aa = new RecordBrowser();
            return aa;
        }

        protected override PagedGridPanel CreatePager()
        {
            SummaryRowFactory aa = new SummaryRowFactory();
            return aa;
        }

        protected override ResultsView CreateTracker()
        {
            SummaryFactory aa = new SummaryFactory();
            return aa;
        }

        protected override ScrollHostView CreateAssembler()
        {
            ScrollHostView aa = new ScrollHostView();
            return aa;
        }

        protected override ExportPanel CreateViewer()
        {
            ExportPanel aa = new ExportPanel();
            return aa;
        }

        protected override ProcessorBase BuildOutput(IRegistryCatalog aa, System.Collections.IEnumerable ab, int ac)
        {
            // The catalog is cast to IEntityFactory here and in SetSource, so a catalog without
            // that interface throws InvalidCastException.
            CollectionSource ad = new CollectionSource((IEntityFactory)aa, ab, ac);
            return ad;
        }

        public SummaryReport()
        {
        }

        public SummaryReport(ReportSettings aa) : base(aa)
        {
        }

        public void LoadFrom(IConfigurationSettings aa)
        {
            // Must run before SetSource, which reads the editor's layout.
            base.Editor(aa);

            this.SetSource(aa.Owner());
        }

        protected override void Initialize()
        {
        }

        public IRegistryCatalog GetNextButton()
        {
            return this.ActiveData;
        }

        public void SetSource(IRegistryCatalog aa)
        {
            this.ActiveData = aa;
            this.ItemSource = new App.Commit.ItemSet((IEntityFactory)this.ActiveData, this.Editor().Layout());
        }
    }
}
