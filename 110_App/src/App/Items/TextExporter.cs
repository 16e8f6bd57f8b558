/*
 * Exports records to a text file at the output path. It writes a header line of four StringTable
 * fields separated by a StringTable separator, then each IReportable2 through
 * PartyDispatcher.WritePartyText with that same separator. Progress is reported per record, and
 * the file is closed in finally whether writing completes, stops early or fails.
 */
using System;
using System.Collections.Generic;
using System.Text;

using App.Adapters2;
using App.Binding;
using App.Formats;
using App.Forms3;
using App.Resources;

namespace App.Items
{
    public class TextExporter : ExportFormatBase
    {
        private const string Separator = ";";

        public TextExporter(System.Collections.IEnumerable aa, int ab, string ac) : base(aa, ab, ac)
        {
        }

        public TextExporter(System.Collections.IList aa, string ab) : base(aa, ab)
        {
        }

        public TextExporter(IDocument aa, string ab) : base(aa, ab)
        {
        }

        public TextExporter(IDocument aa, string ab, bool show_path_in_progress_bar) : base(aa, ab, show_path_in_progress_bar)
        {
        }

        private void WriteHeader(System.IO.TextWriter aa)
        {
            aa.Write(StringTable.eaA());
            aa.Write(StringTable.aeE());
            aa.Write(StringTable.eaa());
            aa.Write(StringTable.aeE());
            aa.Write(StringTable.eaB());
            aa.Write(StringTable.aeE());
            aa.WriteLine(StringTable.Bve());
        }

        public override void Write()
        {
            // Opened with append set to false and the system default encoding, so any existing
            // file at the path is replaced.
            System.IO.TextWriter aa = new System.IO.StreamWriter(this.outputPath, false, System.Text.Encoding.Default);
            try
            {
                this.WriteHeader(aa);
                this.BeginProgress(this.count, this.CreateCountLabel());
                int ab = 1;
                foreach (System.Object ae in this.items)
                {
                    IReportable2 ad = ae as IReportable2;
                    if (ad != null)
                    {
                        PartyDispatcher.WritePartyText(aa, ad, StringTable.aeE());
                        // A true result returns at once without calling EndProgress; the finally
                        // block still closes the file.
                        bool af = this.ReportProgress(this.count, ab, this.CreateRowLabel(ad, ab));
                        if (af)
                        {
                            return;
                        }
                    }
                    ab = ab + 1;
                }
                this.EndProgress(this.count, this.count, this.CreateEmptyLabel());
            }
            finally
            {
                aa.Close();
            }
        }
    }
}
