/*
 * Builds a five-column CellGrid listing a procedure's debtor bank cards. It holds a header row,
 * then one numbered row per card whose IsActive is false, or a single row of empty-value marks
 * when the procedure has no cards at all. All working state (procedure id, running row number,
 * grid, font and column widths) lives in static fields reached through paired getter and setter
 * methods. BuildSheet must therefore refill them before AddRows reads them, and two sheets built
 * at once on different threads would overwrite each other's state.
 */
using App.Appointments;
using App.Resources;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
namespace Reporting2
{
    [ComVisible(true)]
    public class DocumentTableSheet
    {
        /// <summary>
        /// Static, so every instance shares one value; the constructor and BuildSheet both write
        /// it.
        /// </summary>
        private static Guid procedureId;
        private static int rowNumber;
        private static CellGrid grid;
        private static System.Drawing.Font cellFont;
        private static float[] columnWidths;
        private static Guid ProcedureId()
        {
            return procedureId;
        }

        private static void ProcedureId(Guid value)
        {
            procedureId = value;
        }

        private static int RowNumber()
        {
            return rowNumber;
        }

        private static void RowNumber(int value)
        {
            rowNumber = value;
        }

        private static CellGrid Grid()
        {
            return grid;
        }

        private static void Grid(CellGrid value)
        {
            grid = value;
        }

        private static System.Drawing.Font CellFont()
        {
            return cellFont;
        }

        private static void CellFont(System.Drawing.Font value)
        {
            cellFont = value;
        }

        private static float[] ColumnWidths()
        {
            return columnWidths;
        }

        private static void ColumnWidths(float[] value)
        {
            columnWidths = value;
        }

        /// <summary>
        /// Keeps this instance's id so BuildSheet can restore the shared static one, which a
        /// later-constructed sheet may have overwritten.
        /// </summary>
        private readonly Guid ownProcedureId;

        public DocumentTableSheet(Guid aa)
        {
            ownProcedureId = aa;
            DocumentTableSheet.ProcedureId(aa);
        }

        public CellGrid BuildSheet()
        {
            DocumentTableSheet.ProcedureId(ownProcedureId);
            DocumentTableSheet.CellFont(new System.Drawing.Font(StringTable.ReportFontName(), 10f));
            DocumentTableSheet.Grid(new CellGrid());
            // The value given to RowCount equals the number of cells in each row here, five.
            Grid().RowCount(5);
            // Widths in column order; they total 478.6, and each cell below takes its width by
            // index.
            DocumentTableSheet.ColumnWidths(new float[]{30.8f, 111.2f, 83.2f, 155.9f, 97.5f});
            List<TextCell> aa = new List<TextCell>();
            TextCell ab = new TextCell(StringTable.BankCardNumberColumn(), CellFont(), 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, ColumnWidths()[0]);
            aa.Add(ab);
            ab = new TextCell(StringTable.BankCardDescriptionColumn(), CellFont(), 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, ColumnWidths()[1]);
            aa.Add(ab);
            ab = new TextCell(StringTable.BankCardBalanceColumn(), CellFont(), 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, ColumnWidths()[2]);
            aa.Add(ab);
            ab = new TextCell(StringTable.BankCardReferenceColumn(), CellFont(), 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, ColumnWidths()[3]);
            aa.Add(ab);
            ab = new TextCell(StringTable.BankCardCurrencyColumn(), CellFont(), 0, 0, System.Drawing.ContentAlignment.MiddleCenter, true, false, 0, ColumnWidths()[4]);
            aa.Add(ab);
            Grid().Rows().Add(aa);
            // Numbering of data rows starts at 1; the header row is not counted.
            DocumentTableSheet.RowNumber(1);
            AddRows();
            return Grid();
        }

        private static void AddRows()
        {
            // Loads the card data for the id in the static field, which BuildSheet has just reset
            // from this instance.
            global::DataSync.DebtorBankCardDataSet aa = global::AppointmentSync.RecordStore.LoadById(ProcedureId(), null);
            List<TextCell> ab;
            // An empty card table yields one placeholder row of five empty-value marks and returns
            // early.
            if (aa.DebtorBankCardTable.Count == 0)
            {
                ab = new List<TextCell>();
                TextCell ac = new TextCell(StringTable.EmptyValueMark(), CellFont(), 0, 0, System.Drawing.ContentAlignment.TopCenter, true, false, 0, ColumnWidths()[0]);
                ab.Add(ac);
                ac = new TextCell(StringTable.EmptyValueMark(), CellFont(), 0, 0, System.Drawing.ContentAlignment.TopCenter, true, false, 0, ColumnWidths()[1]);
                ab.Add(ac);
                ac = new TextCell(StringTable.EmptyValueMark(), CellFont(), 0, 0, System.Drawing.ContentAlignment.TopCenter, true, false, 0, ColumnWidths()[2]);
                ab.Add(ac);
                ac = new TextCell(StringTable.EmptyValueMark(), CellFont(), 0, 0, System.Drawing.ContentAlignment.TopCenter, true, false, 0, ColumnWidths()[3]);
                ab.Add(ac);
                ac = new TextCell(StringTable.EmptyValueMark(), CellFont(), 0, 0, System.Drawing.ContentAlignment.TopCenter, true, false, 0, ColumnWidths()[4]);
                ab.Add(ac);
                Grid().Rows().Add(ab);
                return;
            }

            foreach (global::DataSync.DebtorBankCardDataSet.DebtorBankCardRow ad in aa.DebtorBankCardTable)
            {
                var ae = new List<TextCell>();
                // Only inactive cards are listed; if every card is active, no rows follow the
                // header and no placeholder is added either.
                if (!ad.IsActive)
                {
                    TextCell af = new TextCell(RowNumber().ToString(), CellFont(), 0, 0, System.Drawing.ContentAlignment.TopCenter, true, false, 0, ColumnWidths()[0]);
                    ae.Add(af);
                    af = new TextCell(ad.Description, CellFont(), 0, 0, System.Drawing.ContentAlignment.TopLeft, true, false, 0, ColumnWidths()[1]);
                    ae.Add(af);
                    // The third column is always left blank for listed cards.
                    af = new TextCell(string.Empty, CellFont(), 0, 0, System.Drawing.ContentAlignment.TopRight, true, false, 0, ColumnWidths()[2]);
                    ae.Add(af);
                    af = new TextCell(ad.Reference, CellFont(), 0, 0, System.Drawing.ContentAlignment.TopCenter, true, false, 0, ColumnWidths()[3]);
                    ae.Add(af);
                    af = new TextCell(ad.CurrencyCode, CellFont(), 0, 0, System.Drawing.ContentAlignment.TopCenter, true, false, 0, ColumnWidths()[4]);
                    ae.Add(af);
                    Grid().Rows().Add(ae);
                    // The counter rises only for rows actually added, so numbers run 1, 2, 3
                    // without gaps even when active cards sit between them; checked makes an
                    // overflow throw OverflowException.
                    DocumentTableSheet.RowNumber(checked(RowNumber() + 1));
                }
            }
        }
    }
}
