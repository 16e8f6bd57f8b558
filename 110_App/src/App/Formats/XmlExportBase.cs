/*
 * Writes records as an XML document through an XmlWriter and reports progress for each record.
 * ExportToString wraps this to return indented XML text built in memory. Write opens the document
 * and a root element and writes each IReportable2 through PartyDispatcher. Items that are not
 * reportable are skipped but still advance the row number.
 */
using System;
using System.Collections.Generic;

using App.Adapters2;
using App.Binding;
using App.Forms3;
using App.Resources;

namespace App.Formats
{
    public class XmlExportBase : PagedReportBase
    {
        /// <summary>
        /// Must be assigned before Write runs. Only the list-and-writer constructor sets it, so
        /// subclasses such as XmlFileExporter assign it themselves.
        /// </summary>
        protected System.Xml.XmlWriter writer;

        public XmlExportBase(System.Collections.IEnumerable aa, int ab) : base(aa, ab)
        {
        }

        public XmlExportBase(System.Collections.IList aa) : base(aa)
        {
        }

        public XmlExportBase(IDocument aa) : base(aa)
        {
        }

        public XmlExportBase(System.Collections.IList aa, System.Xml.XmlWriter ab) : base(aa)
        {
            this.writer = ab;
        }

        public static string ExportToString(System.Collections.IList aa)
        {
            System.IO.StringWriter ac = new System.IO.StringWriter();
            System.Xml.XmlTextWriter ab = new System.Xml.XmlTextWriter(ac);
            ab.Formatting = System.Xml.Formatting.Indented;
            new XmlExportBase(aa, ab).Write();
            return (ac.ToString());
        }

        public override void Write()
        {
            try
            {
                this.writer.WriteStartDocument();
                this.writer.WriteStartElement(StringTable.EyQ());
                this.BeginProgress(this.count, this.CreateCountLabel());
                int aa = 1;
                foreach (System.Object ae in this.items)
                {
                    IReportable2 ac = ae as IReportable2;
                    if (ac != null)
                    {
                        PartyDispatcher.WriteParty(this.writer, ac);
                        // A true result ends the export early without calling EndProgress; the
                        // finally block still closes the root element.
                        bool af = this.ReportProgress(this.count, aa, this.CreateRowLabel(ac, aa));
                        if (af)
                        {
                            return;
                        }
                    }
                    aa = aa + 1;
                }
                this.EndProgress(this.count, this.count, this.CreateEmptyLabel());
            }
            finally
            {
                this.writer.WriteFullEndElement();
            }
        }
    }
}
