/*
 * Reads one or more XML report files and writes their numeric values into a working copy of a
 * ledger table; the caller's own table changes only when MergeIntoTarget is called. ImportReports
 * sets the candidate dates and the divisor, then imports each file. ImportFile checks the root
 * element and walks two sections recursively. Each element name is mapped through NodeColumns to a
 * report line, and ImportValue scales each parsed attribute and stores it on the row whose date
 * and complex id match. Rows fed by certain total lines are collected in lists, so
 * RecalculateTotals can recompute their derived sums after each file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml;
using App.Data4;
using App.Resources;
using DataSync;
using log4net;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Storage
{
    /// <summary>
    /// Holds the import state for one ledger table and one complex id: a working copy that receives
    /// all writes, the file list, the candidate dates and the rows collected for recalculation.
    /// Create it, call ImportReports, then call MergeIntoTarget to push the results into the
    /// caller's table.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class LedgerImporter
    {
        /// <summary>
        /// Rows registered for Line1100 values. This list and the eleven below are filled by
        /// RegisterRow, one list per total line. They are never cleared, so they grow across every
        /// file and may hold the same row many times.
        /// </summary>
        private List<LedgerTable.LedgerRow> KDovalAddResult;
        private List<LedgerTable.LedgerRow> KDovalSubResult;
        private List<LedgerTable.LedgerRow> KDovalSubDopResult;
        private List<LedgerTable.LedgerRow> KDovalAddSubResult;
        private List<LedgerTable.LedgerRow> Q2volumRealizSubResult;
        private List<LedgerTable.LedgerRow> KDovalAddSubInp;
        private List<LedgerTable.LedgerRow> Q3volumRealizAdd;
        private List<LedgerTable.LedgerRow> Q3otchDovalAdd;
        private List<LedgerTable.LedgerRow> Q3otchDovalSub;
        private List<LedgerTable.LedgerRow> Q3otchDovalAddInp;
        private List<LedgerTable.LedgerRow> Q3otchDovalSubInp;
        private List<LedgerTable.LedgerRow> Q3volumRealizInp;
        /// <summary>
        /// Working copy of the caller's table; every imported value is written here.
        /// </summary>
        private LedgerTable mKMData;
        /// <summary>
        /// Only rows whose a column equals this id receive values.
        /// </summary>
        private Guid mComplexId;
        /// <summary>
        /// The caller's table, left untouched until MergeIntoTarget.
        /// </summary>
        private LedgerTable mData;
        /// <summary>
        /// Candidate dates; ImportElement picks from them the B value a row must have to receive a
        /// value.
        /// </summary>
        private List<DateTime> mYears;
        /// <summary>
        /// Divisor for every imported value. Zero makes each division throw, which ImportValue
        /// logs, so nothing is stored.
        /// </summary>
        private int mFileLen;
        private IList<string> mFilesAdd;
        /// <summary>
        /// Built lazily by GetReports. If a caller assigns it first, that list is used instead of
        /// the file paths.
        /// </summary>
        public IList<DocumentConfig> Reports;

        /// <summary>
        /// Maps XML element names to report columns. Order matters, because ImportElement takes the
        /// first entry with a matching name unless the parent element decides otherwise. Four names
        /// appear twice with different lines, and those duplicates are what the parent lookup
        /// resolves. Names are compared case-sensitively with the element's Name.
        /// </summary>
        private static readonly List<KeyValuePair<string, ColumnDescriptor>> NodeColumns = new List<KeyValuePair<string, ColumnDescriptor>>()
        {
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfe(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1600]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfF(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1100]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bff(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1110]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfG(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1120]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfg(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1130]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfH(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1140]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfh(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1150]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfI(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1160]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfi(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1170]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfJ(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1180]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfj(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1190]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfK(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1200]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfk(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1210]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfL(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1220]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfl(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1230]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfi(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1240]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfM(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1250]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfm(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1260]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfN(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1700]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfn(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1300]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfO(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1310]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfo(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1320]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfP(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1340]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfp(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1350]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfQ(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1360]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfq(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1370]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfR(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1400]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfr(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1410]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfS(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1420]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfs(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1430]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfT(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1450]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bft(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1500]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfr(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1510]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfU(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1520]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfu(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1530]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfs(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1540]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfT(), ColumnDescriptor.PrimaryDescriptors[ReportLine.Line1550]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfV(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2110]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfv(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2120]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfW(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2100]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfw(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2210]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfX(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2220]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfx(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2200]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfY(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2310]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfy(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2320]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BfZ(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2330]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.Bfz(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2340]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BGA(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2350]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BGa(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2300]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BGB(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2410]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BGb(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2421]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BGC(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2430]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BGc(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2450]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.XL(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2460]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BGD(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2400]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BGd(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2510]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BGE(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2520]),
            new KeyValuePair<string, ColumnDescriptor>(StringTable.BGe(), ColumnDescriptor.SecondaryDescriptors[ReportLine.Line2500])
        };

        private static ILog Log = LogManager.GetLogger(typeof(LedgerImporter));

        /// <summary>
        /// The setter casts to List&lt;DateTime&gt;, so any other IList implementation throws
        /// InvalidCastException; ImportReports passes a List.
        /// </summary>
        private IList<DateTime> Years
        {
            get { return mYears; }
            set { mYears = (List<DateTime>)value; }
        }

        private int FileLength
        {
            get { return mFileLen; }
            set { mFileLen = value; }
        }

        /// <summary>
        /// Single-file form. mData keeps the caller's table and mKMData a copy of it. Writes made
        /// during import go only to the copy.
        /// </summary>
        public LedgerImporter(ref LedgerTable VData, Guid ComplexId, string fileName)
        {
            this.KDovalAddResult = new List<LedgerTable.LedgerRow>();
            this.KDovalSubResult = new List<LedgerTable.LedgerRow>();
            this.KDovalSubDopResult = new List<LedgerTable.LedgerRow>();
            this.KDovalAddSubResult = new List<LedgerTable.LedgerRow>();
            this.Q2volumRealizSubResult = new List<LedgerTable.LedgerRow>();
            this.KDovalAddSubInp = new List<LedgerTable.LedgerRow>();
            this.Q3volumRealizAdd = new List<LedgerTable.LedgerRow>();
            this.Q3otchDovalAdd = new List<LedgerTable.LedgerRow>();
            this.Q3otchDovalSub = new List<LedgerTable.LedgerRow>();
            this.Q3otchDovalAddInp = new List<LedgerTable.LedgerRow>();
            this.Q3otchDovalSubInp = new List<LedgerTable.LedgerRow>();
            this.Q3volumRealizInp = new List<LedgerTable.LedgerRow>();
            mKMData = null;
            mYears = new List<DateTime>();
            mFileLen = 0;
            mFilesAdd = new List<string>();
            Reports = null;
            mData = VData;
            mKMData = (LedgerTable) VData.Copy();
            mComplexId = ComplexId;
            // The single path becomes the only entry of the list that GetReports reads.
            mFilesAdd.Add(fileName);
        }

        /// <summary>
        /// Multi-file form. It is the same as the one above, except that the array itself becomes
        /// the file list.
        /// </summary>
        public LedgerImporter(ref LedgerTable VData, Guid ComplexId, string[] fileNames)
        {
            this.KDovalAddResult = new List<LedgerTable.LedgerRow>();
            this.KDovalSubResult = new List<LedgerTable.LedgerRow>();
            this.KDovalSubDopResult = new List<LedgerTable.LedgerRow>();
            this.KDovalAddSubResult = new List<LedgerTable.LedgerRow>();
            this.Q2volumRealizSubResult = new List<LedgerTable.LedgerRow>();
            this.KDovalAddSubInp = new List<LedgerTable.LedgerRow>();
            this.Q3volumRealizAdd = new List<LedgerTable.LedgerRow>();
            this.Q3otchDovalAdd = new List<LedgerTable.LedgerRow>();
            this.Q3otchDovalSub = new List<LedgerTable.LedgerRow>();
            this.Q3otchDovalAddInp = new List<LedgerTable.LedgerRow>();
            this.Q3otchDovalSubInp = new List<LedgerTable.LedgerRow>();
            this.Q3volumRealizInp = new List<LedgerTable.LedgerRow>();
            mKMData = null;
            mYears = new List<DateTime>();
            mFileLen = 0;
            mFilesAdd = new List<string>();
            Reports = null;
            mData = VData;
            mKMData = (LedgerTable) VData.Copy();
            mComplexId = ComplexId;
            // The array reference is used as is, replacing the empty list created above. A null or
            // empty array leaves GetReports returning null.
            mFilesAdd = fileNames;
        }

        /// <summary>
        /// Builds one DocumentConfig per path on the first call and returns the same list
        /// afterwards, so every call shares the same DocumentConfig objects. With no paths it
        /// builds nothing and returns null.
        /// </summary>
        public IList<DocumentConfig> GetReports()
        {
            if (Reports == null)
            {
                if (mFilesAdd != null)
                {
                    if (mFilesAdd.Count > 0)
                    {
                        Reports = new List<DocumentConfig>();
                        foreach (string filePath in mFilesAdd)
                            this.Reports.Add(new DocumentConfig(filePath));
                    }
                }
            }
            return this.Reports;
        }

        /// <summary>
        /// Entry point. It needs at least one file: if GetReports returns null, the foreach throws
        /// NullReferenceException. Each element of years must be a boxed DateTime, or ToList throws
        /// InvalidCastException before any file is read.
        /// </summary>
        public bool ImportReports(int fileLen, ArrayList years)
        {
            this.Years = years.Cast<DateTime>().ToList();
            this.FileLength = fileLen;
            bool flag = false;
            // The non-short-circuit | makes every file import even after one succeeds. The result
            // is true if at least one file imported.
            foreach (DocumentConfig file in GetReports())
                flag = flag | this.ImportFile(file);
            return flag;
        }

        /// <summary>
        /// Returns false when the root name differs from the expected one, when the expected child
        /// is missing, or when anything throws; a thrown exception is also logged and recorded on
        /// the file through SetLoadError. On success both sections are walked and the collected
        /// totals are recomputed.
        /// </summary>
        private bool ImportFile(DocumentConfig rssFile)
        {
            bool flag;
            try
            {
                // The root name is lowercased before an exact comparison, so its case in the file
                // does not matter here, unlike the element names matched later.
                if (Operators.CompareString(rssFile.Document.DocumentElement.Name.ToLower(), StringTable.BGF(), false) != 0)
                {
                    flag = false;
                }
                else
                {
                    // Only the first child with the expected name is used.
                    XmlNode xmlNode1 = rssFile.Document.DocumentElement.ChildNodes.Cast<XmlNode>().FirstOrDefault<XmlNode>(item => Operators.CompareString(item.Name.ToLower(), StringTable.dfE(), false) == 0);
                    if (xmlNode1 != null)
                    {
                        // Either section may be absent. FirstOrDefault then yields null, and
                        // ImportSection logs the resulting exception while the other section still
                        // runs.
                        var xmlNode2 = xmlNode1.ChildNodes.Cast<XmlNode>().FirstOrDefault<XmlNode>(item => Operators.CompareString(item.Name.ToLower(), StringTable.dfe(), false) == 0);
                        var xmlNode3 = xmlNode1.ChildNodes.Cast<XmlNode>().FirstOrDefault<XmlNode>(item => Operators.CompareString(item.Name.ToLower(), StringTable.dfF(), false) == 0);
                        // Both sections write with overwrite, so where they hit the same row,
                        // column and date, the second section's value stays.
                        this.ImportSection(rssFile, xmlNode2);
                        this.ImportSection(rssFile, xmlNode3);
                        // Runs after each file, over every row collected so far, including rows
                        // from earlier files.
                        this.RecalculateTotals();
                        flag = true;
                    }
                    else
                    {
                        flag = false;
                    }
                }
            }
            catch (Exception ex1)
            {
                // SetProjectError and ClearProjectError keep the Visual Basic Err object in step.
                // The exception is logged and turned into a false result instead of being
                // rethrown.
                ProjectData.SetProjectError(ex1);
                Exception ex2 = ex1;
                Log.Error(ex2);
                rssFile.SetLoadError(ex2);
                flag = false;
                ProjectData.ClearProjectError();
            }
            return flag;
        }

        /// <summary>
        /// Recomputes the derived total on every collected row, list by list. The order follows the
        /// dependencies: K uses G and j, t uses n, Q and T, and in the chain V, w, z, ac, aE each
        /// uses the one before. One try covers all loops, so an exception stops the remaining lists
        /// for this pass and is only logged.
        /// </summary>
        private void RecalculateTotals()
        {
            try
            {
                foreach (LedgerTable.LedgerRow row in KDovalAddResult)
                    row.G = row.b + row.C + row.c + row.D + row.d + row.E + row.e + row.F + row.f;
                foreach (LedgerTable.LedgerRow row in KDovalSubResult)
                    row.j = row.g + row.H + row.h + row.I + row.i + row.J;
                foreach (LedgerTable.LedgerRow row in KDovalSubDopResult)
                    row.K = row.G + row.j;
                // n subtracts L while adding the other five parts; for example k=10, l=5, L=3 and
                // the rest 0 gives 12.
                foreach (LedgerTable.LedgerRow row in KDovalAddSubResult)
                    row.n = row.k + row.l + row.M + row.m + row.N - row.L;
                foreach (LedgerTable.LedgerRow row in Q2volumRealizSubResult)
                    row.Q = row.O + row.o + row.P + row.p;
                foreach (LedgerTable.LedgerRow row in KDovalAddSubInp)
                    row.T = row.q + row.R + row.r + row.S + row.s;
                foreach (LedgerTable.LedgerRow row in Q3volumRealizAdd)
                    row.t = row.n + row.Q + row.T;
                // For example U=100 and u=30 give V=70; with v=10 and W=5, the next loop gives
                // w=55 for a row in both lists.
                foreach (LedgerTable.LedgerRow row in Q3otchDovalAdd)
                    row.V = row.U - row.u;
                foreach (LedgerTable.LedgerRow row in Q3otchDovalSub)
                    row.w = row.V - row.v - row.W;
                foreach (LedgerTable.LedgerRow row in Q3otchDovalAddInp)
                    row.z = row.w + row.X + row.x - row.Y + row.y - row.Z;
                foreach (LedgerTable.LedgerRow row in Q3otchDovalSubInp)
                    row.ac = row.z - row.aA + row.aB + row.ab - row.aC;
                foreach (LedgerTable.LedgerRow row in Q3volumRealizInp)
                    row.aE = row.ac + row.aD + row.ad;
            }
            catch (Exception ex1)
            {
                ProjectData.SetProjectError(ex1);
                Exception ex2 = ex1;
                Log.Error(StringTable.BGf(), ex2);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Wraps one section walk, so a failure in it, including a null section, is logged without
        /// aborting the file.
        /// </summary>
        private void ImportSection(DocumentConfig equipmentType, XmlNode node)
        {
            try
            {
                this.ImportChildren(equipmentType, node);
            }
            catch (Exception ex1)
            {
                ProjectData.SetProjectError(ex1);
                Exception ex2 = ex1;
                Log.Error(StringTable.BGG(), ex2);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Depth-first walk over every descendant of node. Each child whose name equals a
        /// NodeColumns key is imported once per matching entry, so a name listed twice is imported
        /// twice and resolves to the same column both times. The walk then descends into that child
        /// whether or not it matched.
        /// </summary>
        private void ImportChildren(DocumentConfig equipmentType, XmlNode node)
        {
            foreach (object childNode1 in (IEnumerable)node.ChildNodes)
            {
                XmlNode childNode = (XmlNode)childNode1;
                foreach (KeyValuePair<string, ColumnDescriptor> field1 in NodeColumns)
                {
                    KeyValuePair<string, ColumnDescriptor> field = field1;
                    // CompareString with textCompare false is an ordinal, case-sensitive
                    // comparison.
                    if (Operators.CompareString(field.Key, childNode.Name, false) == 0)
                        this.ImportElement(equipmentType, childNode);
                }
                this.ImportChildren(equipmentType, childNode);
            }
        }

        /// <summary>
        /// Resolves the column for one element, picks the three dates its attributes belong to, and
        /// stores up to four attribute values. It is only called for names present in NodeColumns,
        /// so equipment is never empty.
        /// </summary>
        private void ImportElement(DocumentConfig equipmentType, XmlNode node)
        {
            if (node == null || node.Attributes == null)
                return;
            var equipment = NodeColumns.Where(f => f.Key == node.Name).ToArray();
            var field = equipment[0]; // Выбирается первое по порядку значение если не найдено полное совпадение.
            if (equipment.Length > 1 && node.ParentNode != null)
            {
                // Выбор колонки по родительскому элементу, когда совпадений несколько.
                KeyValuePair<string, ColumnDescriptor> keyValuePair = NodeColumns.FirstOrDefault(f => f.Key == node.ParentNode.Name);
                // If the parent name is not in NodeColumns, FirstOrDefault returns a default pair
                // whose Key is null, so nothing matches and the first candidate is kept.
                foreach (KeyValuePair<string, ColumnDescriptor> x in equipment)
                {
                    // Integer division by 100 compares hundreds; for example 1240 and a parent at
                    // 1200 both give 12, while 1170 gives 11. When several candidates match, the
                    // last one wins.
                    if (keyValuePair.Key != null && (int) x.Value.GetKey()/100 == ((int) keyValuePair.Value.GetKey()/100))
                        field = x;
                }
            }
            // GetReportYear counts a 1 January date toward the previous Version. So for Version
            // 2020 both 2020-06-30 and 2021-01-01 match, while 2020-01-01 does not. The last
            // matching date in Years wins.
            var year = Years.LastOrDefault(e => e.Date.Year == GetReportYear(e, equipmentType.Version));
            // year2 and year3 repeat the test one and two years earlier. When nothing matches,
            // LastOrDefault yields default(DateTime), so only rows dated DateTime.MinValue could
            // receive the value.
            var year2 = Years.LastOrDefault(e => e.Date.Year == GetReportYear(e, equipmentType.Version)-1);
            var year3 = Years.LastOrDefault(e => e.Date.Year == GetReportYear(e, equipmentType.Version)-2);

            // All four writes go to the same column. The second and third attributes both target
            // year2, so when both parse, the third overwrites the second.
            ImportValue(equipmentType, node.Attributes[StringTable.BGg()], year, field.Value.GetKey());
            ImportValue(equipmentType, node.Attributes[StringTable.BGH()], year2, field.Value.GetKey());
            ImportValue(equipmentType, node.Attributes[StringTable.BGh()], year2, field.Value.GetKey());
            ImportValue(equipmentType, node.Attributes[StringTable.BGI()], year3, field.Value.GetKey());
        }

        /// <summary>
        /// Returns n + 1 for a 1 January date and n otherwise; the time of day is not checked.
        /// </summary>
        private int GetReportYear(DateTime x, int n)
        {
            return x.Month == 1 && x.Day == 1 ? n + 1 : n;
        }

        /// <summary>
        /// Recomputes every derived total on one row and returns the same row. Each line reads
        /// totals set by the lines above it, for example K from G and j, and t from n, Q and T.
        /// Reordering the lines would mix old and new values.
        /// </summary>
        private LedgerTable.LedgerRow Recalculate(LedgerTable.LedgerRow row)
        {
            row.G = row.b + row.C + row.c + row.D + row.d + row.E + row.e + row.F + row.f;
            row.j = row.g + row.H + row.h + row.I + row.i + row.J;
            row.K = row.G + row.j;
            row.n = row.k + row.l + row.M + row.m + row.N - row.L;
            row.Q = row.O + row.o + row.P + row.p;
            row.T = row.q + row.R + row.r + row.S + row.s;
            row.t = row.n + row.Q + row.T;
            row.V = row.U - row.u;
            row.w = row.V - row.v - row.W;
            row.z = row.w + row.X + row.x - row.Y + row.y - row.Z;
            row.ac = row.z - row.aA + row.aB + row.ab - row.aC;
            row.aE = row.ac + row.aD + row.ad;
            return row;
        }

        /// <summary>
        /// Stores one attribute value on a matching row of the working copy, then recomputes that
        /// row's totals. A missing attribute, or a value that decimal.TryParse rejects under the
        /// current culture, is skipped with no log.
        /// </summary>
        private void ImportValue(DocumentConfig equipmentType, XmlAttribute cells, DateTime year, ReportLine number)
        {
            if (cells == null)
                return;
            decimal d;
            if (!decimal.TryParse(cells.Value, out d))
                return;
            try
            {
                // Only the first row whose B equals year and whose a equals the complex id is
                // updated, because the loop breaks after it. With no matching row the value is
                // dropped.
                foreach (LedgerTable.LedgerRow row1 in mKMData.A)
                {
                    LedgerTable.LedgerRow row = row1;
                    if (DateTime.Compare(row.B, year) == 0 && row.a == mComplexId)
                    {
                        // RegisterRow may add the row to a list for RecalculateTotals before the
                        // value is written.
                        if (!RegisterRow(ref number, ref d, row, equipmentType))
                            break;
                        // The stored value is d * Limit / FileLength, as text; for example d=250,
                        // Limit=1000 and FileLength=500 give 500. number.ToString() is passed as
                        // the target name. A zero FileLength throws DivideByZeroException, which
                        // the catch below logs.
                        RecordHelper.SetRowValue(row, number.ToString(), Conversions.ToString(decimal.Divide(decimal.Multiply(d, (decimal) equipmentType.Limit), (decimal) FileLength)), RecordHelper.WriteMode.Overwrite);
                        // Recomputed after every single write, so the row's totals are current
                        // even for lines that RegisterRow does not track.
                        row = this.Recalculate(row);
                        break;
                    }
                }
            }
            catch (Exception ex1)
            {
                ProjectData.SetProjectError(ex1);
                Exception ex2 = ex1;
                Log.Error(StringTable.BGi(), ex2);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Pushes the working copy into the caller's table. With preserveChanges false, incoming
        /// values replace current ones on rows with matching keys, and MissingSchemaAction.Ignore
        /// drops schema the target lacks. Call this after ImportReports; called before it, it
        /// merges only the unchanged copy.
        /// </summary>
        public void MergeIntoTarget()
        {
            mData.Merge(mKMData, false, MissingSchemaAction.Ignore);
        }

        /// <summary>
        /// Adds the row to the list kept for the total line that number names, so RecalculateTotals
        /// refreshes it after the file. number and num are passed by ref but are not reassigned
        /// here.
        /// </summary>
        private bool RegisterRow(ref ReportLine number, ref decimal num, LedgerTable.LedgerRow row, DocumentConfig RSSFileUnitType)
        {
            if (number == ReportLine.Line1100)
            {
                // For Line1100 the value is also written straight into G as a double, with the
                // same d * Limit / FileLength as ImportValue.
                row.G = Convert.ToDouble(decimal.Divide(decimal.Multiply(num, (decimal) RSSFileUnitType.Limit), (decimal) FileLength));
                KDovalAddResult.Add(row);
                return true;
            }
            else if (number == ReportLine.Line1200)
            {
                KDovalSubResult.Add(row);
                return true;
            }
            else if (number == ReportLine.Line1600)
            {
                KDovalSubDopResult.Add(row);
                return true;
            }
            else if (number == ReportLine.Line1300)
            {
                KDovalAddSubResult.Add(row);
                return true;
            }
            else if (number == ReportLine.Line1400)
            {
                Q2volumRealizSubResult.Add(row);
                return true;
            }
            else if (number == ReportLine.Line1500)
            {
                KDovalAddSubInp.Add(row);
                return true;
            }
            else if (number == ReportLine.Line1700)
            {
                Q3volumRealizAdd.Add(row);
                return true;
            }
            else if (number == ReportLine.Line2100)
            {
                Q3otchDovalAdd.Add(row);
                return true;
            }
            else if (number == ReportLine.Line2200)
            {
                Q3otchDovalSub.Add(row);
                return true;
            }
            else if (number == ReportLine.Line2300)
            {
                Q3otchDovalAddInp.Add(row);
                return true;
            }
            else if (number == ReportLine.Line2400)
            {
                Q3otchDovalSubInp.Add(row);
                return true;
            }
            else if (number == ReportLine.Line2500)
            {
                Q3volumRealizInp.Add(row);
                return true;
            }

            // Any other line number reaches here without registering the row.
            return true;
        }
    }
}
