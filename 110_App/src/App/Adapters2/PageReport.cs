/*
 * Wizard page that plugs an AppSettings2 document into the generic WizardForm machinery by
 * supplying the editor, navigator, RowFactory, ModelResolver, scroll host, export panel and
 * CollectionSource output. ReportFactory constructs it with report settings and then calls
 * CreateColumnFormat. That call hands the configuration to the base editor and then sets the
 * active data. SetSource builds ItemSource from the active data and the editor's layout, so the
 * editor has to be set before SetSource runs.
 */
using System.Collections.Generic;

using App.Formats2;
using App.Forms3;
using App.Import2;
using App.Items;
using App.Processing;

namespace App.Adapters2
{
    public class PageReport : WizardForm
    {
        private AppSettings2 settings = new AppSettings2();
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
            // The as cast leaves settings null when the document passed in is of any other type.
            this.settings = aa as AppSettings2;
        }

        protected override RecordBrowser CreateNavigator()
        {
            RecordBrowser aa = new RecordBrowser();
            return aa;
        }

        protected override PagedGridPanel CreatePager()
        {
            RowFactory aa = new RowFactory();
            return aa;
        }

        protected override ResultsView CreateTracker()
        {
            ModelResolver aa = new ModelResolver();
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
            // The catalog is cast to IEntityFactory here and again in SetSource, so an active
            // catalog without that interface throws InvalidCastException.
            CollectionSource ad = new CollectionSource((IEntityFactory)aa, ab, ac);
            return ad;
        }

        public PageReport()
        {
        }

        public PageReport(ReportSettings aa) : base(aa)
        {
        }

        public void CreateColumnFormat(IConfigurationSettings aa)
        {
            // This has to come first, because SetSource reads this.Editor().Layout() to build the
            // item set.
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
