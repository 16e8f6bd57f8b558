/*
 * Builds a six-column table of outstanding amounts for one procedure and returns it as a CellGrid.
 * BuildReport resets the shared static state and adds two header rows, then runs the first, second
 * and third sections in that order. Each section adds caption rows and calls AddRows, which loads
 * registry rows, amount items and ledger entries, and adds one numbered row per group whose
 * balance is above zero. The first section is always written into the grid, while the second and
 * third are built apart and appended only when AddRows flagged a data row for their codes. The
 * file also holds a 32-bit FNV-1a string hash and a set of factory methods.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Runtime.InteropServices;
using System.Drawing;
using App.Appointments;
using App.Resources;
using CreditorRegistry;
using DataAccess;

namespace Reporting2
{
    /// <summary>
    /// Exposed to COM; callers construct it with a procedure id and flag, then call BuildReport.
    /// </summary>
    [ComVisible(true)]
    public class ReceiptBuilder
    {
        /// <summary>
        /// These fields are static, so every instance shares them. BuildReport copies this
        /// instance's procedure id and flag into ProcedureId and IsEfrsb, and resets the flags,
        /// font, grid and widths on each call.
        /// </summary>
        private readonly Guid procedureId;
        /// <summary>
        /// When true, the first section gains category block 10 with an extra caption, and the
        /// second section gains caption CFb and block 44.
        /// </summary>
        private readonly bool isEfrsb;
        private static Guid ProcedureId;
        private static bool IsEfrsb;
        /// <summary>
        /// Running serial printed in the first column; it starts at 1 and continues across all
        /// three sections, so numbering does not restart per section.
        /// </summary>
        private static Int32 RowNumber;
        private static CellGrid Grid;
        private static Font CellFont;
        /// <summary>
        /// Six widths in column order, read by every six-cell row; their sum is 506.8.
        /// </summary>
        private static float[] ColumnWidths;
        /// <summary>
        /// Set only by AddRows when code 41–44 yields a data row; HasThirdSectionRows is the same
        /// for codes 11–15.
        /// </summary>
        private static bool HasSecondSectionRows;
        private static bool HasThirdSectionRows;
        /// <summary>
        /// Only stores the arguments; no data is loaded until BuildReport runs.
        /// </summary>
        public ReceiptBuilder(Guid argDebtRspmID, Boolean argIndEFRSB)
        {
            procedureId = argDebtRspmID;
            isEfrsb = argIndEFRSB;

        }
        /// <summary>
        /// Because all working state is static, one call must finish before another call on any
        /// instance starts, or the rows, numbering and flags of the two calls mix.
        /// </summary>
        public CellGrid BuildReport()
        {
            ProcedureId = procedureId;
            IsEfrsb = isEfrsb;
            HasSecondSectionRows = false;
            HasThirdSectionRows = false;
            CellFont = new Font(StringTable.RL(), 10);
            Grid = new CellGrid();
            // Set to 6, matching the six entries of ColumnWidths.
            Grid.RowCount = 6;

            ColumnWidths = new float[] { 29.4f, 140.6f, 78f, 86.8f, 92f, 80f };
            var headerRow = new List<TextCell>();
            // The first three header cells use NoBottom borders and the matching sub-header cells
            // use NoTop, so each pair reads as one cell over two rows.
            headerRow.Add(new TextCell(StringTable.Bcm(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, false, 0, ColumnWidths[0], Documents.C.NoBottom));
            headerRow.Add(new TextCell(StringTable.CeA(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, false, 0, ColumnWidths[1], Documents.C.NoBottom));
            headerRow.Add(new TextCell(StringTable.CeX(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, false, 0, ColumnWidths[2], Documents.C.NoBottom));
            // This cell's width is fixed at 200 * 0.449 = 89.8 rather than taken from
            // ColumnWidths, and the header row has four cells against six in later rows.
            headerRow.Add(new TextCell(StringTable.Cex(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, true, 0, 200 * 0.449f, Documents.C.All));
            Grid.Rows.Add(headerRow);

            var subHeaderRow = new List<TextCell>();
            subHeaderRow.Add(new TextCell(StringTable.ao(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, false, 2, ColumnWidths[0], Documents.C.NoTop));
            subHeaderRow.Add(new TextCell(StringTable.ao(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, false, 2, ColumnWidths[1], Documents.C.NoTop));
            subHeaderRow.Add(new TextCell(StringTable.ao(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, false, 2, ColumnWidths[2], Documents.C.NoTop));
            subHeaderRow.Add(new TextCell(StringTable.CeY(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, false, 0, ColumnWidths[3], Documents.C.All));
            subHeaderRow.Add(new TextCell(StringTable.Cey(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, false, 0, ColumnWidths[4], Documents.C.All));
            subHeaderRow.Add(new TextCell(StringTable.CeZ(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, false, 0, ColumnWidths[5], Documents.C.All));
            Grid.Rows.Add(subHeaderRow);
            // Numbering is reset here; every section below continues from whatever value the
            // previous one left.
            RowNumber = 1; //NumberPP
            AddFirstSection();
            AddSecondSection();
            AddThirdSection();
            return Grid;
        }

        /// <summary>
        /// Unlike the other two sections, this one is written straight into Grid, so its title,
        /// captions and placeholder rows always appear. Order: codes 1 and 2 with category 1, then
        /// the optional block 10, then block 3.
        /// </summary>
        private static void AddFirstSection()
        {
            var titleRow = new List<TextCell>();
            titleRow.Add(new TextCell(StringTable.Cez(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, true, 0, 0, Documents.C.All));
            Grid.Rows.Add(titleRow);

            var section = Grid;
            AddCaptionRow(ref section, StringTable.CFA());
            Grid = section;
            // 1 NM
            section = Grid;
            AddRows(ref section, 1, 1);
            Grid = section;
            section = Grid;
            AddCaptionRow(ref section, StringTable.CFa());
            Grid = section;
            //2 NM
            section = Grid;
            AddRows(ref section, 2, 1);
            Grid = section;
            section = Grid;
            AddCaptionRow(ref section, StringTable.CFB());
            Grid = section;
            // Block 10 and caption CFb are inserted before block 3 only in this mode.
            if (IsEfrsb)
            {
                //10 NM 
                section = Grid;
                AddCategoryBlock(ref section, 10);
                Grid = section;
                section = Grid;
                AddCaptionRow(ref section, StringTable.CFb());
                Grid = section;
            }
            section = Grid;
            AddCategoryBlock(ref section, 3);
            Grid = section;
        }
        /// <summary>
        /// Built in a separate grid so that, if no code 41–44 produces a positive balance, its
        /// title, captions and placeholder rows are dropped entirely.
        /// </summary>
        private static void AddSecondSection()
        {
            var section = new CellGrid();
            var titleRow = new List<TextCell>();
            titleRow.Add(new TextCell(StringTable.CFC(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, true, 0, 0, Documents.C.All));
            section.Rows.Add(titleRow);

            AddCaptionRow(ref section, StringTable.CFA());
            // 41 NM
            AddRows(ref section, 41, 1);
            AddCaptionRow(ref section, StringTable.CFa());
            // 42 NM
            AddRows(ref section, 42, 1);
            AddCaptionRow(ref section, StringTable.CFB());
            // 43 NM 
            AddCategoryBlock(ref section, 43);
            // Block 44 and its caption are added only in this mode.
            if (IsEfrsb)
            {
                AddCaptionRow(ref section, StringTable.CFb());
                // 44 NM
                AddCategoryBlock(ref section, 44);

            }
            // The flag was reset in BuildReport, so it reflects only rows found during this call.
            if (HasSecondSectionRows)
                Grid.Rows.AddRange(section.Rows);
        }
        /// <summary>
        /// Codes 11–15 all use category 0 and do not depend on IsEfrsb; in AddRows these codes take
        /// the date-based amount query and the lazy ledger fill.
        /// </summary>
        private static void AddThirdSection()
        {
            var section = new CellGrid();
            var titleRow = new List<TextCell>();
            titleRow.Add(new TextCell(StringTable.CFc(), CellFont, 0, 0, ContentAlignment.MiddleCenter, true, true, 0, 0, Documents.C.All));
            section.Rows.Add(titleRow);

            AddCaptionRow(ref section, StringTable.CFA());
            // 11 NM
            AddRows(ref section, 11, 0);
            AddCaptionRow(ref section, StringTable.CFa());
            // 12 NM
            AddRows(ref section, 12, 0);
            AddCaptionRow(ref section, StringTable.CFB());
            // 13 NM
            AddRows(ref section, 13, 0);
            AddCaptionRow(ref section, StringTable.CFb());
            // 14 NM
            AddRows(ref section, 14, 0);
            AddCaptionRow(ref section, StringTable.CFD());
            // 15 NM
            AddRows(ref section, 15, 0);
            if (HasThirdSectionRows)
                Grid.Rows.AddRange(section.Rows);
        }
        /// <summary>
        /// Adds four caption-and-rows pairs for one code with categories 1 to 4; for example, block
        /// 3 calls AddRows for (3,1), (3,2), (3,3) and (3,4).
        /// </summary>
        private static void AddCategoryBlock(ref CellGrid argYnp, byte argidNP)
        {
            AddCaptionRow(ref argYnp, StringTable.CFd());
            AddRows(ref argYnp, argidNP, 1);

            AddCaptionRow(ref argYnp, StringTable.CFE());
            AddRows(ref argYnp, argidNP, 2);

            AddCaptionRow(ref argYnp, StringTable.CFe());
            AddRows(ref argYnp, argidNP, 3);

            AddCaptionRow(ref argYnp, StringTable.CFF());
            AddRows(ref argYnp, argidNP, 4);

        }
        /// <summary>
        /// One full-row cell with width 0 and left alignment, unlike the six-cell data rows.
        /// </summary>
        private static void AddCaptionRow(ref CellGrid argY, String argstrNP)
        {
            var captionRow = new List<TextCell>();
            captionRow.Add(new TextCell(argstrNP, CellFont, 0, 0, ContentAlignment.MiddleLeft, true, true, 0, 0, Documents.C.All));
            argY.Rows.Add(captionRow);
        }
        /// <summary>
        /// Adds data rows for one code and category to argY, or a single placeholder row if none
        /// qualify. Each data row is a group of registry rows sharing the same a value, and its
        /// balance is the sum of the group's items' Fee2 minus the ledger amounts posted against
        /// those items.
        /// </summary>
        private static void AddRows(ref CellGrid argY, byte argidNP, byte argidNM)
        {
            byte category = argidNM;

            // Kept to detect below whether this call added any numbered row.
            var startNumber = RowNumber;

            var rowsData = new CreditorRegistryDataSet();
            DataSetLoader2.LoadByTypeCodes(ProcedureId, argidNP, category, rowsData, false, null, null);
            // Only registry rows whose A equals SessionId are used; if none remain, all loading is
            // skipped and the placeholder row is written.
            var currentRows = rowsData.A.Where(row => row.A == row.SessionId).ToList();

            if (currentRows.Count > 0)
            {
                byte status = 0;
                var itemsData = new CreditorRegistryDataSet();
                // Codes outside 11–15 load amounts by kind, with the kind code mapped from the
                // code and status 0.
                if (argidNP < 11 || argidNP > 15)
                {
                    AmountQueries.LoadByKind(ProcedureId, argidNP, (int)AmountQueries.MapStatusToCode((long)argidNP, (long)status), DateTime.Now, itemsData, false, false, null);
                }
                else
                {
                    AmountQueries.LoadByCodeAndDate(ProcedureId, argidNP, DateTime.Now, itemsData, false, null);
                }
                // Items must have a null ordinal and Identifier equal to ProfileId. If Column41 is
                // set, Rank must not be 1; if Column05 is set, Priority must equal the category,
                // which is 0 for every third-section call.
                var items = itemsData.a.Where(item => item.IsOrdinalNull() && item.Identifier == item.ProfileId
                    && (item.IsColumn41Null() || item.Rank != 1)
                    && (item.IsColumn05Null() || item.Priority == category)).ToList();

                var ledgerData = new CreditorRegistryDataSet();
                if (argidNP < 11 || argidNP > 15)
                {
                    LedgerRepository.FillInTransaction(ProcedureId, ledgerData, null);
                }
                else
                {
                    LedgerRepository.FillInTransactionLazy(ProcedureId, ledgerData, null);
                }
                List<Guid> itemIds = items.Select(item => item.Identifier).ToList();
                // Keeps ledger entries that point at a kept item and whose RegistryId equals
                // ParentId.
                var ledgerEntries = ledgerData.B.Where(entry => itemIds.Contains(entry.AltId) && entry.RegistryId == entry.ParentId).ToList();

                // One output row per distinct a value, in first-seen order.
                var rowIds = currentRows.Select(row => row.a).Distinct().ToList();
                foreach (var rowId in rowIds)
                {
                    var matchingRows = currentRows.Where(row => row.a == rowId).ToList();
                    List<Guid> rowKeys = matchingRows.Select(row => row.A).ToList();
                    var matchingItems = items.Where(item => rowKeys.Contains(item.CreditorId)).ToList();
                    List<Guid> itemKeys = matchingItems.Select(item => item.Identifier).ToList();
                    var paid = ledgerEntries.Where(entry => itemKeys.Contains(entry.AltId)).Sum(entry => entry.Amount);
                    // Example: items with Fee2 100 and 50 and ledger entries totalling 120 give
                    // rest 30 and a row; entries totalling 150 give rest 0 and no row.
                    var rest = matchingItems.Sum(item => item.Fee2) - paid;

                    if (rest > 0)
                    {
                        // The group is never empty, so this takes the first row's Status, which
                        // may itself be null.
                        string description = matchingRows.Select(row => row.Status).FirstOrDefault();
                        var dataRow = new List<TextCell>();
                        dataRow.Add(new TextCell(RowNumber.ToString(), CellFont, 0, 0, ContentAlignment.TopCenter, true, false, 0, ColumnWidths[0], Documents.C.All));
                        dataRow.Add(new TextCell(description, CellFont, 0, 0, ContentAlignment.TopLeft, true, false, 0, ColumnWidths[1], Documents.C.All));
                        // The balance is formatted with the BQa format string; the last three
                        // columns get the ao text.
                        dataRow.Add(new TextCell(String.Format(StringTable.BQa(), rest), CellFont, 0, 0, ContentAlignment.TopRight, true, false, 0, ColumnWidths[2], Documents.C.All));
                        dataRow.Add(new TextCell(StringTable.ao(), CellFont, 0, 0, ContentAlignment.TopCenter, true, false, 0, ColumnWidths[3], Documents.C.All));
                        dataRow.Add(new TextCell(StringTable.ao(), CellFont, 0, 0, ContentAlignment.TopCenter, true, false, 0, ColumnWidths[4], Documents.C.All));
                        dataRow.Add(new TextCell(StringTable.ao(), CellFont, 0, 0, ContentAlignment.TopCenter, true, false, 0, ColumnWidths[5], Documents.C.All));
                        argY.Rows.Add(dataRow);
                        // Checked arithmetic throws OverflowException instead of wrapping if the
                        // serial passes Int32.MaxValue.
                        RowNumber = checked(RowNumber + 1);

                        // A placeholder row never sets these flags, so only real data rows make
                        // the second or third section appear.
                        if (argidNP >= 41 && argidNP <= 44)
                        {
                            HasSecondSectionRows = true;
                        }
                        if (argidNP >= 11 && argidNP <= 15)
                        {
                            HasThirdSectionRows = true;
                        }
                    }
                }
            }
            // Also reached when groups existed but every balance was zero or negative; the
            // placeholder row is not numbered and RowNumber stays unchanged.
            if (RowNumber == startNumber)
            {
                var emptyRow = new List<TextCell>();
                emptyRow.Add(new TextCell(StringTable.CW(), CellFont, 0, 0, ContentAlignment.TopCenter, true, false, 0, ColumnWidths[0], Documents.C.All));
                emptyRow.Add(new TextCell(StringTable.CW(), CellFont, 0, 0, ContentAlignment.TopCenter, true, false, 0, ColumnWidths[1], Documents.C.All));
                emptyRow.Add(new TextCell(StringTable.CW(), CellFont, 0, 0, ContentAlignment.TopCenter, true, false, 0, ColumnWidths[2], Documents.C.All));
                emptyRow.Add(new TextCell(StringTable.CW(), CellFont, 0, 0, ContentAlignment.TopCenter, true, false, 0, ColumnWidths[3], Documents.C.All));
                emptyRow.Add(new TextCell(StringTable.CW(), CellFont, 0, 0, ContentAlignment.TopCenter, true, false, 0, ColumnWidths[4], Documents.C.All));
                emptyRow.Add(new TextCell(StringTable.CW(), CellFont, 0, 0, ContentAlignment.TopCenter, true, false, 0, ColumnWidths[5], Documents.C.All));
                argY.Rows.Add(emptyRow);
            }
        }
    }

    /// <summary>
    /// Computes the 32-bit FNV-1a hash over a string's UTF-16 code units.
    /// </summary>
    internal sealed class FnvHasher
    {
        internal static uint Hash(String argText)
        {
            var hash = 2166136261u;
            // Null and empty input both return the offset basis 2166136261.
            if (argText != null)
                for (int i = 0; i < argText.Length; i++)
                {
                    // Each 16-bit char is XORed in whole, then multiplied by the FNV prime; the
                    // product wraps modulo 2^32. For ASCII text this matches byte-wise FNV-1a over
                    // the same characters.
                    hash = (((uint)(argText[i])) ^ hash) * 16777619;
                }
            return hash;
        }
    }

    /// <summary>
    /// Each method returns a new instance on every call, typed as the DataAccess2 interface the
    /// caller expects.
    /// </summary>
    public static class Factories {
        /// <summary>
        /// The adapter is given the provider and null as its second argument.
        /// </summary>
        public static global::DataAccess2.IAddressResolver CreateAdapter(global::DataAccess2.IAddressProvider2 provider) { return new global::App.WebHost.PropsDialogAdapter(provider, null); }
        public static global::DataAccess2.IFieldSource CreateWrapper(global::DataAccess2.IAddressResolver resolver, global::DataAccess2.FamilyMember member) { return new global::App.WebHost.AddressBridge(resolver, member); }
        public static global::DataAccess2.IEntityConverter<OBVEVO.Domain.DebtorFamily.Dependent.Dependent> CreateDependentSource() { return new DependentEntityConverter(); }
    }
}
