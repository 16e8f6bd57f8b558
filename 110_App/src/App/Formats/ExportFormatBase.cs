/*
 * Base for exporters that write records to a file path. It adds the output path to the paged
 * report base, plus a flag for how that path appears in the start label. CreateCountLabel returns
 * a HeaderLabel that formats the total, the plural form for that total, and either the full path
 * or only the file name.
 */
using System.Collections.Generic;

using App.Adapters2;
using App.Core2;
using App.Resources;

namespace App.Formats
{
    public abstract class ExportFormatBase : PagedReportBase
    {
        protected string outputPath;

        public abstract override void Write();

        /// <summary>
        /// Defaults to true, so the full path is shown unless the four-argument IDocument
        /// constructor passes false.
        /// </summary>
        public bool includePath = true;
        
        public ExportFormatBase(System.Collections.IEnumerable aa, int ab, string ac) : base(aa, ab)
        {
            this.outputPath = ac;
        }

        public ExportFormatBase(System.Collections.IList aa, string ab) : base(aa)
        {
            this.outputPath = ab;
        }

        public ExportFormatBase(IDocument aa, string ab) : base(aa)
        {
            this.outputPath = ab;
        }

        public ExportFormatBase(IDocument aa, string ab, bool show_path_in_progress_bar) : base(aa)
        {
            this.outputPath = ab;
            this.includePath = show_path_in_progress_bar;
        }
        
        protected override INamedValue CreateCountLabel()
        {
            HeaderLabel aa = new HeaderLabel(this.count, this.outputPath, this.includePath);
            return aa;
        }

        public class HeaderLabel : INamedValue
        {
            private int _total;
            private string _file_name;
            private bool _show_file_path;
        
            public HeaderLabel(int aa, string ab, bool show_file_path)
            {
                this._total = aa;
                this._file_name = ab;
                this._show_file_path = show_file_path;
            }

            public string GetName()
            {
                // With the flag off, only the final path segment is shown; for example,
                // reports\out.csv becomes out.csv.
                string aa = this._show_file_path ? this._file_name : System.IO.Path.GetFileName(this._file_name);
                string ab = string.Format(StringTable.eAz(), this._total, App.CreditorDemands.PluralForm.QuaternaryForms().Pluralize(this._total), aa);
                return (ab);
            }
        }
    }
}
