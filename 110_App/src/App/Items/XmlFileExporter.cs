/*
 * Writes records as indented XML to a file. It opens an XmlTextWriter on the path, hands it to
 * XmlExportBase.Write, and flushes and closes it afterwards. Its progress start label shows either
 * the full path or only the file name, depending on includePath.
 */
using System.Collections.Generic;
using System.Text;

using App.Adapters2;
using App.Core2;
using App.Formats;

namespace App.Items
{
    public class XmlFileExporter : XmlExportBase
    {
        private string filePath;

        public bool includePath = true;

        public XmlFileExporter(System.Collections.IEnumerable aa, int ab, string ac) : base(aa, ab)
        {
            this.filePath = ac;
        }

        public XmlFileExporter(System.Collections.IList aa, string ab) : base(aa)
        {
            this.filePath = ab;
        }

        public XmlFileExporter(IDocument aa, string ab) : base(aa)
        {
            this.filePath = ab;
        }

        public XmlFileExporter(IDocument aa, string ab, bool show_path_in_progress_bar) : base(aa)
        {
            this.filePath = ab;
            this.includePath = show_path_in_progress_bar;
        }

        public override void Write()
        {
            System.Xml.XmlTextWriter aa = new System.Xml.XmlTextWriter(this.filePath, System.Text.Encoding.Default);
            try
            {
                aa.Formatting = System.Xml.Formatting.Indented;
                this.writer = aa;
                base.Write();
            }
            finally
            {
                // Clearing the field before closing leaves the exporter holding no reference to
                // the closed writer.
                this.writer = null;
                aa.Flush();
                aa.Close();
            }
        }

        /// <summary>
        /// Overridden because the path is kept in filePath here rather than in ExportFormatBase's
        /// outputPath, while still reusing that class's HeaderLabel.
        /// </summary>
        protected override INamedValue CreateCountLabel()
        {
            ExportFormatBase.HeaderLabel aa = new ExportFormatBase.HeaderLabel(this.count, this.filePath, this.includePath);
            return aa;
        }
    }
}
