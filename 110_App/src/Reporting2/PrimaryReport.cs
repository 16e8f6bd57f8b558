/*
 * Builds an eight-column balance table as a CellGrid for one request id, covering only records in
 * the long-term or short-term investment groups that are both selected and included. BuildDocument
 * resets the running totals, creates a fresh font and grid, and then renders in a fixed order: two
 * header rows, one body row per matching record (or four placeholder rows when none match), and a
 * totals footer. The debit and credit totals are shared fields that CreateRow adds to, so the
 * footer must be rendered after the body rows or it would show zero.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using App.Appointments;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using Microsoft.VisualBasic.CompilerServices;

namespace Reporting2
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class PrimaryReport
    {
        #region Поля, Свойства

        /// <summary>
        /// Set once by the constructor and used by BuildDocument to load the records the table is
        /// built from.
        /// </summary>
        private Guid m_idRequestSearch;
        
        /// <summary>
        /// Both the font and the grid are recreated at the start of each BuildDocument call, and
        /// every Render and Create method writes into them, so these methods only work after
        /// BuildDocument has set them.
        /// </summary>
        private Font m_font;
        private CellGrid m_erc;
        /// <summary>
        /// Running totals are filled while rows are rendered and reset at the start of each
        /// BuildDocument call.
        /// </summary>
        private double m_totalDebt;
        /// <summary>
        /// Counts only rows whose credit cell shows an amount; rows with a placeholder in that
        /// column add nothing.
        /// </summary>
        private double m_totalCredit;

        /// <summary>
        /// Format string given to string.Format with the amount as argument 0, for both body cells
        /// and footer totals.
        /// </summary>
        private readonly string m_moneyFormat;
        /// <summary>
        /// Eight captions in column order, read by index 0 to 7 in RenderHeader to match the grid's
        /// RowCount of 8.
        /// </summary>
        private readonly string[] m_tableHeader;

        #endregion // Поля, Свойства

        /// <summary>
        /// Only stores the id and loads the strings; no data is read and no grid exists until
        /// BuildDocument runs.
        /// </summary>
        public PrimaryReport(Guid idRequestSearch)
        {
            TotalDebt = 0;
            TotalCredit = 0;

            m_moneyFormat = StringTable.CachedString973();

            m_tableHeader = new[]
            {
                StringTable.BalanceTableHeader1(),
                StringTable.BalanceTableHeader2(),
                StringTable.BalanceTableHeader3(),
                StringTable.BalanceTableHeader4(),
                StringTable.BalanceTableHeader5(),
                StringTable.BalanceTableHeader6(),
                StringTable.BalanceTableHeader7(),
                StringTable.BalanceTableHeader8()
            };

            RequestSearchId = idRequestSearch;
        }

        /// <summary>
        /// Example: two matching records with debits 100 and 50 give two header rows, body rows
        /// numbered 1 and 2, and a footer whose debit total is formatted from 150.
        /// </summary>
        public CellGrid BuildDocument()
        {
            m_font = new Font(StringTable.FontName(), 10);
            m_erc = new CellGrid();
            m_erc.RowCount = 8;
            TotalDebt = 0;
            TotalCredit = 0;

            RecordRepository2.LoadExtended(RequestSearchId);

            // Keeps a record when its GroupId equals either investment-group Guid and both
            // IsSelected and IsIncluded are true; ItemList order is kept, and it fixes the row
            // numbering.
            List<DebtAccount.ItemListRow> accounts = RecordRepository2.LoadExtended(RequestSearchId).ItemList.ToList<DebtAccount.ItemListRow>()
                .Where(a => (a.GroupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LongInvestments)
                             || a.GroupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ShortInvestments))
                            && a.IsSelected && a.IsIncluded).ToList<DebtAccount.ItemListRow>();

            // The header goes in first so that the two caption rows sit above every data row.
            RenderHeader();

            // With no matching record the body becomes four numbered placeholder rows, and the
            // footer totals stay at the zero set above.
            if (accounts.Count > 0)
            {
                RenderContent(accounts);
            }
            else
            {
                RenderEmptyTable();
            }

            // The double totals are converted to decimal only for formatting the footer.
            RenderFooter(new decimal(TotalDebt), new decimal(TotalCredit));

            return m_erc;
        }

        #region Render

        private void RenderEmptyTable()
        {
            // Always four rows, numbered 1 to 4, regardless of any data.
            for(int i = 1; i <= 4; i++)
            {
                CreateEmptyRow(i);
            }
        }

        private void RenderContent(List<DebtAccount.ItemListRow> accounts)
        {            
            // The row number is the list index plus one, so the first record is shown as 1.
            for (int index = 0; index <= accounts.Count - 1; index++)
            {
                CreateRow(index + 1, accounts[index]);
            }
        }

        /// <summary>
        /// Fills eight cells in header order: number, name, debit, credit, then four placeholder
        /// cells. An amount that is shown is also added to its running total, and one replaced by a
        /// placeholder is not.
        /// </summary>
        private void CreateRow(int rowIndex, DebtAccount.ItemListRow account)
        {
            List<TextCell> rowItem = new List<TextCell>();

            rowItem.Add(new TextCell(Conversions.ToString(rowIndex), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(account.AccountName, m_font, 0, 0, ContentAlignment.TopLeft, true, false));

            // Accounts without a number show a placeholder in the debit column, and their
            // ExternalBalanceD is left out of TotalDebt.
            if (account.IsAccountWithoutNumber())
            {
                rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            }
            else
            {
                rowItem.Add(new TextCell(string.Format(m_moneyFormat, account.ExternalBalanceD), m_font, 0, 0, ContentAlignment.TopRight, true, false));
                TotalDebt += account.ExternalBalanceD;
            }

            // A credit of exactly 0 also gets a placeholder, so zero credits are never printed as
            // amounts.
            if (account.IsAccountWithoutNumberC() || account.ExternalBalanceC == 0)
            {
                rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            }
            else
            {
                rowItem.Add(new TextCell(string.Format(m_moneyFormat, account.ExternalBalanceC), m_font, 0, 0, ContentAlignment.TopRight, true, false));
                TotalCredit += account.ExternalBalanceC;
            }

            // Columns five to eight are always placeholders in data rows.
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));

            m_erc.Rows.Add(rowItem);
        }

        /// <summary>
        /// Keeps the eight-column shape with only the row number filled in, so an empty table lines
        /// up with the header.
        /// </summary>
        private void CreateEmptyRow(int rowIndex)
        {
            List<TextCell> rowItem = new List<TextCell>();

            rowItem.Add(new TextCell(Conversions.ToString(rowIndex), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopLeft, true, false));
            
            m_erc.Rows.Add(rowItem);
        }

        /// <summary>
        /// Two header rows: the captions from m_tableHeader, then a row of column numbers.
        /// </summary>
        private void RenderHeader()
        {
            List<TextCell> rowItem = new List<TextCell>();
            rowItem.Add(new TextCell(m_tableHeader[0], m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(m_tableHeader[1], m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(m_tableHeader[2], m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(m_tableHeader[3], m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(m_tableHeader[4], m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(m_tableHeader[5], m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(m_tableHeader[6], m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(m_tableHeader[7], m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            m_erc.Rows.Add(rowItem);

            // A new list is needed because the first one was already handed to m_erc.Rows.
            rowItem = new List<TextCell>();
            rowItem.Add(new TextCell(StringTable.ColumnNumber1(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(StringTable.ColumnNumber2(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(StringTable.ColumnNumber3(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(StringTable.ColumnNumber4(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(StringTable.ColumnNumber5(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(StringTable.ColumnNumber6(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(StringTable.ColumnNumber7(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(StringTable.ColumnNumber8(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            m_erc.Rows.Add(rowItem);
        }

        /// <summary>
        /// Footer cells line up with the body: a placeholder for the number column, the caption,
        /// the two totals in the same money format as the body, and four placeholders.
        /// </summary>
        private void RenderFooter(decimal incomingDebtBal, decimal incomingCreditBal)
        {
            List<TextCell> rowItem = new List<TextCell>();
            // The first two cells use the shorter TextCell constructor, while all the other cells
            // in the table use the longer one.
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, ContentAlignment.TopCenter, true));

            rowItem.Add(new TextCell(StringTable.BalanceTotalCaption(), m_font, ContentAlignment.MiddleLeft, true));
            rowItem.Add(new TextCell(string.Format(m_moneyFormat, incomingDebtBal), m_font, 0, 0, ContentAlignment.TopRight, true, false));
            rowItem.Add(new TextCell(string.Format(m_moneyFormat, incomingCreditBal), m_font, 0, 0, ContentAlignment.TopRight, true, false));

            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            rowItem.Add(new TextCell(StringTable.DefaultColumnState(), m_font, 0, 0, ContentAlignment.TopCenter, true, false));
            m_erc.Rows.Add(rowItem);
        }
        #endregion // Render

        #region Доступ

        /// <summary>
        /// Private wrappers over the fields; nothing outside the class reads these values.
        /// </summary>
        private Guid RequestSearchId
        {
            get { return m_idRequestSearch; }
            set { m_idRequestSearch = value; }
        }

        /// <summary>
        /// Written by BuildDocument (reset) and CreateRow (sum), and read once for the footer.
        /// </summary>
        private double TotalDebt
        {
            get { return m_totalDebt; }
            set { m_totalDebt = value; }
        }

        /// <summary>
        /// Same life cycle as TotalDebt, for the credit column.
        /// </summary>
        private double TotalCredit
        {
            get { return m_totalCredit; }
            set { m_totalCredit = value; }
        }

        #endregion // Доступ
    }
}
