/*
 * Turns a mail row into printable CellGrid tables. BuildCharacterGrid spreads the row's Status
 * string one character per cell across at least fourteen cells. BuildSummaryTable lists the mail
 * item and every file in its attachment folder, and sets RecordCount to the number of listed
 * items. The row lives in a static field written by the constructor, so every instance reads the
 * row passed to the most recent construction. ResolveFolderPath finds or creates the folder for
 * the row's Id, and LoadFileNames fills the static file-name list that BuildSummaryTable reads.
 */
using App.Appointments;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
namespace Reporting2
{
    [ComVisible(true)]
    public class ReportTableBuilder
    {
        private static global::CreditorRegistry.MailOutDataSet.MailOutRow mailRow;
        private static List<string> fileNames;
        /// <summary>
        /// Zero until BuildSummaryTable runs; afterwards it is the attachment file count plus one
        /// for the mail item itself.
        /// </summary>
        public int RecordCount;
        public ReportTableBuilder(global::CreditorRegistry.MailOutDataSet.MailOutRow aa)
        {
            mailRow = aa;
        }

        public CellGrid BuildCharacterGrid()
        {
            System.Drawing.Font aa = new System.Drawing.Font(StringTable.ReportFontName(), 8.5f);
            CellGrid ab = new CellGrid();
            string ac = mailRow.Status;
            int ad = 0;
            int ae = default;
            int af = default;
            TextCell ag = default;
            List<TextCell> ah = new List<TextCell>();
            // An empty Status gives fourteen empty cells, counter 0 through 13.
            if (ac.Length == 0)
            {
                ad = 0;
                do
                {
                    ag = new TextCell(string.Empty, aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 12.3f);
                    ah.Add(ag);
                    ad = (ad + 1);
                }
                while (!(ad > 13));
            }
            else
            {
                ae = (ac.Length - 1);
                af = 0;
                while (af <= ae)
                {
                    ag = new TextCell(Conversions.ToString(ac[af]), aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 12.3f);
                    ah.Add(ag);
                    af = (af + 1);
                }
                // Pads shorter strings up to fourteen cells: a five-character Status gets empty
                // cells for positions 5 through 13, nine in all, while a Status of fourteen or
                // more characters is neither padded nor cut.
                if (ac.Length < 14)
                {
                    ad = ac.Length;
                    do
                    {
                        ag = new TextCell(string.Empty, aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 12.3f);
                        ah.Add(ag);
                        ad = (ad + 1);
                    }
                    while (!(ad > 13));
                }
            }
            ab.Rows().Add(ah);
            // The value given to RowCount matches the fourteen-cell minimum, though a longer
            // Status produces more cells.
            ab.RowCount(14);
            return ab;
        }

        public CellGrid BuildSummaryTable()
        {
            System.Drawing.Font aa = new System.Drawing.Font(StringTable.ReportFontName(), 8.5f);
            CellGrid ab = new CellGrid();
            List<TextCell> ac = new List<TextCell>();
            TextCell ad = new TextCell(StringTable.MailTableNumberHeader(), aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 37.2f);
            ac.Add(ad);
            ad = new TextCell(StringTable.MailTableItemHeader(), aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 121.1f);
            ac.Add(ad);
            ad = new TextCell(StringTable.MailTableCountHeader(), aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 55.9f);
            ac.Add(ad);
            ad = new TextCell(StringTable.MailTableValueHeader(), aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 61f);
            ac.Add(ad);
            ab.Rows().Add(ac);
            // Must run before the loop below, which reads the static list this call replaces.
            LoadFileNames(ResolveFolderPath(mailRow.OwnerId, mailRow.Id));
            int ae = 1;
            List<TextCell> af = new List<TextCell>();
            ad = new TextCell(Conversions.ToString(ae), aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 37.2f);
            af.Add(ad);
            ad = new TextCell(mailRow.Sender, aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 121.1f);
            af.Add(ad);
            // The mail item itself is always row 1, with a quantity of 1 and the row's Cost as its
            // value.
            ad = new TextCell(Conversions.ToString(1), aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 55.9f);
            af.Add(ad);
            ad = new TextCell(mailRow.Cost.ToString(), aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 61f);
            af.Add(ad);
            ab.Rows().Add(af);
            foreach (var ag in fileNames)
            {
                ae = (ae + 1);
                List<TextCell> ah = new List<TextCell>();
                ad = new TextCell(Conversions.ToString(ae), aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 37.2f);
                ah.Add(ad);
                ad = new TextCell(ag, aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 121.1f);
                ah.Add(ad);
                ad = new TextCell(Conversions.ToString(1), aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 55.9f);
                ah.Add(ad);
                // Attachment rows carry a quantity of 1 and no value.
                ad = new TextCell(string.Empty, aa, 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, 61f);
                ah.Add(ad);
                ab.Rows().Add(ah);
            }

            // Counts the mail item plus each file, so three files give rows numbered 1 to 4 and a
            // RecordCount of 4.
            RecordCount = (fileNames.Count + 1);
            ab.RowCount(4);
            return ab;
        }

        private static void LoadFileNames(string aa)
        {
            fileNames = new List<string>();
            var ab = new System.IO.DirectoryInfo(aa);
            foreach (var ad in ab.GetFiles())
            {
                var ag = new global::AppointmentSync.ImageFile(ad.FullName);
                string ae = ag.fileName;
                if (ag.fileName.Length > 0)
                {
                    // InStrRev returns the 1-based position of the last separator, or 0 when
                    // absent; if it sits at position 5, Left keeps the first four characters.
                    // Names with no separator, and empty names, are added unchanged.
                    int af = Strings.InStrRev(ae, StringTable.FileExtensionSeparator(), -1, CompareMethod.Binary);
                    if (af > 0)
                    {
                        ae = Strings.Left(ae, af - 1);
                    }
                }

                fileNames.Add(ae);
            }
        }

        public static string ResolveFolderPath(Guid aa, Guid ab)
        {
            string ac = Path.Combine(global::DataAccess.DocumentPaths.EnsureSecondaryFolders(aa, null), StringTable.MailAttachmentsFolderName());
            System.IO.DirectoryInfo ad = new System.IO.DirectoryInfo(ac);
            // GetDirectories filters by the Id text, then a binary, case-sensitive comparison
            // keeps only an exact name match; the folder at ac must exist or GetDirectories
            // throws.
            System.IO.DirectoryInfo ae = ad.GetDirectories(ab.ToString()).FirstOrDefault(af => Operators.CompareString(af.Name, ab.ToString(), false) == 0);
            if (ae == null)
            {
                // A missing folder is created, so the returned path exists once this succeeds.
                ad.CreateSubdirectory(ab.ToString());
                return Path.Combine(ac, ab.ToString());
            }
            else
            {
                return ae.FullName;
            }
        }
    }
}
