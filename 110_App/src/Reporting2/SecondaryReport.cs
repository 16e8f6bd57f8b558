/*
 * Builds a six-column table of cash holdings as a CellGrid for one request id. BuildDocument first
 * loads the account entries into m_rsjs, then collects records from the cash-assets group and the
 * cash kind, and Prepare turns each one into a ReportLine. A line's values come either from the
 * record's JSON item or from the matching account entry and its bank contact, which GetRSOrg
 * fetches and keeps in m_rsOrgs. The table is then filled with three header rows, one row per
 * line, and a footer total that is left blank when the non-zero lines use more than one currency.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using App.Appointments;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;


namespace Reporting2
{
    [ComVisible(true)]
    public class SecondaryReport
    {
        private const int m_idGroupItemPropertyBankMoney = 1;
        private const string m_retailNo = "-1";
        private const string m_money = "рубль";

        #region Поля, Свойства

        /// <summary>
        /// Set by the constructor, and used for every repository load in BuildDocument.
        /// </summary>
        private Guid m_idRequestSearch;
        private Font m_font;
        private CellGrid m_erc;
        /// <summary>
        /// Six widths, one per column by index; the merged header and footer cells use sums of
        /// them.
        /// </summary>
        private float[] m_widthColumns;
        /// <summary>
        /// Account entries for the request, searched by IdOrg in Prepare, so they must be loaded
        /// before Prepare runs.
        /// </summary>
        private List<AccountSet.AccountEntry> m_rsjs;
        /// <summary>
        /// Contact cache filled by GetRSOrg; it is created only in the constructor, so it carries
        /// over between BuildDocument calls on the same instance.
        /// </summary>
        private List<BankContactCollection.ContactRow> m_rsOrgs;
   
        #endregion // Поля, Свойства

        /// <summary>
        /// BuildDocument recreates the grid, widths and font itself, so each call starts a fresh
        /// table.
        /// </summary>
        public SecondaryReport(Guid idRequestSearch)
        {
            m_font = new Font(
                StringTable.FontName(),
                11
                );
            m_erc = new CellGrid { RowCount = 6 };
            m_widthColumns = new[] { 27F, 150F, 125F, 75F, 90F, 90F };
            m_rsjs = new List<AccountSet.AccountEntry>();
            m_rsOrgs = new List<BankContactCollection.ContactRow>();
            RequestSearchId = idRequestSearch;
        }

        /// <summary>
        /// Order matters: entries are loaded first, then records, then Prepare, then header, rows
        /// and footer.
        /// </summary>
        public CellGrid BuildDocument()
        {
            m_erc = new CellGrid { RowCount = 6 };
            m_widthColumns = new[] { 27F, 150F, 125F, 75F, 90F, 90F };
            m_font = new Font(
                StringTable.FontName(),
                11
                );
            // Prepare reads these entries, so they are loaded before any record is turned into a
            // line.
            AccountSet accountSet = EntryRepository.LoadByFilter(RequestSearchId);

            if (accountSet != null && accountSet.Entries.Any())
            {
                // m_rsjs is replaced only when the loaded set is non-null and has entries.
                m_rsjs = accountSet.Entries.ToList();
            }

            var properties = new List<DebtAccount.ItemListRow>();

            // From the cash-assets group, only records that are not deleted and have OperationType
            // 1 are kept.
            DebtAccount debtAccount = RecordRepository2.LoadFiltered(RequestSearchId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets));

            if (debtAccount != null && debtAccount.ItemList.Any())
            {
                properties.AddRange(debtAccount.ItemList.Where(rsAccount => !rsAccount.IsDeleted() && rsAccount.OperationType == 1));
            }

            // Every record of the cash kind is added with no filter, after the cash-assets ones,
            // so its lines get numbers after theirs.
            debtAccount = RecordRepository2.LoadFiltered(RequestSearchId, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Cash));

            if (debtAccount != null && debtAccount.ItemList.Any())
            {
                properties.AddRange(debtAccount.ItemList);
            }

            // Prepare may drop records, so there can be fewer lines than records.
            var items = Prepare(properties);

            RenderHeader();
            foreach (var item in items)
            {
                RenderTableCell(item);
            }

            // The footer gets all lines so it can check currencies and sum balances.
            RenderFooter(items);

            return m_erc;
        }

        #region Render

        /// <summary>
        /// Columns five and six get the same formatted balance. Example: Balance 1500 and Currency
        /// "usd" are formatted with the separator string followed by "usd"; a line with no currency
        /// gets no suffix.
        /// </summary>
        private void RenderTableCell(ReportLine line)
        {
            string currency = string.IsNullOrEmpty(line.Currency) ? string.Empty : StringTable.CurrencySeparator() + line.Currency;

            var rowItem = new List<TextCell>
                          {
                              new TextCell(line.LineNumber.ToString(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[0]),
                              new TextCell(line.ItemName, m_font, 0, 0, ContentAlignment.TopLeft, true, false, 0, m_widthColumns[1]),
                              new TextCell(line.AccountNumber, m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[2]),
                              new TextCell(line.ItemType, m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[3]),
                              new TextCell(string.Format(StringTable.BalanceWithCurrencyFormat(), line.Balance, currency), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[4]),
                              new TextCell(string.Format(StringTable.BalanceWithCurrencyFormat(), line.Balance, currency), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[5])
                          };

            m_erc.Rows.Add(rowItem);
        }

        /// <summary>
        /// Three header rows: a group caption over the two balance columns, the column captions,
        /// and a row of column numbers.
        /// </summary>
        private void RenderHeader()
        {
            var rowItem = new List<TextCell>
                          {
                              new TextCell(string.Empty, m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[0]),
                              new TextCell(string.Empty, m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[1]),
                              new TextCell(string.Empty, m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[2]),
                              new TextCell(string.Empty, m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[3]),
                              new TextCell( m_font, StringTable.BalanceGroupHeader(), 0, 0, ContentAlignment.TopCenter, true, 2, 0, (m_widthColumns[4] + m_widthColumns[5] ))
                          };

            m_erc.Rows.Add(rowItem);

            rowItem = new List<TextCell>
                      {
                          new TextCell(StringTable.CashTableHeader1(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 2, m_widthColumns[0]),
                          new TextCell(StringTable.CashTableHeader2(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 2, m_widthColumns[1]),
                          new TextCell(StringTable.CashTableHeader3(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 2, m_widthColumns[2]),
                          new TextCell(StringTable.CashTableHeader4(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 2, m_widthColumns[3]),
                          new TextCell(StringTable.CashTableHeader5(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[4]),
                          new TextCell(StringTable.CashTableHeader6(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[5])
                      };

            m_erc.Rows.Add(rowItem);

            rowItem = new List<TextCell>
                      {
                          new TextCell(StringTable.ColumnNumber1(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[0]),
                          new TextCell(StringTable.ColumnNumber2(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[1]),
                          new TextCell(StringTable.ColumnNumber3(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[2]),
                          new TextCell(StringTable.ColumnNumber4(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[3]),
                          new TextCell(StringTable.ColumnNumber5(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[4]),
                          new TextCell(StringTable.ColumnNumber6(), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[5])
                      };

            m_erc.Rows.Add(rowItem);
        }

        /// <summary>
        /// The caption cell's width is the sum of the first four columns (27 + 150 + 125 + 75 =
        /// 377), so the totals line up under columns five and six.
        /// </summary>
        private void RenderFooter(IEnumerable<ReportLine> lines)
        {
            var rowItem = new List<TextCell>
                          {
                              new TextCell(m_font, StringTable.CashTotalCaption(), 0, 0, ContentAlignment.MiddleLeft, true, 4, 0, m_widthColumns[0] + m_widthColumns[1] + m_widthColumns[2] + m_widthColumns[3])
                          };

            // Zero balances are ignored in the currency check, so a zero line in another currency
            // does not blank the totals.
            IEnumerable<ReportLine> nonZeroLines = lines.Where(line => line.Balance != 0);

            // Example: 100 in "usd" and 50 in "eur" form two groups, so both total cells are left
            // empty.
            if (nonZeroLines.GroupBy(line => line.Currency).Count() > 1)
            {
                rowItem.Add(new TextCell(string.Empty, m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[4]));
                rowItem.Add(new TextCell(string.Empty, m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[5]));
            }
            else
            {
                // Example: 100 "usd", 0 "eur" and 50 "usd" form one non-zero group, so the total
                // is 150 with the "usd" suffix; zero lines add nothing to the sum.
                double total = lines.Sum(line => line.Balance);
                ReportLine firstLine = nonZeroLines.FirstOrDefault();
                // When every balance is zero there is no first line, and the total has no currency
                // suffix.
                string currency = firstLine == null ? string.Empty : StringTable.CurrencySeparator() + firstLine.Currency;

                rowItem.Add(new TextCell(string.Format(StringTable.BalanceWithCurrencyFormat(), total, currency), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[4]));
                rowItem.Add(new TextCell(string.Format(StringTable.BalanceWithCurrencyFormat(), total, currency), m_font, 0, 0, ContentAlignment.TopCenter, true, false, 0, m_widthColumns[5]));
            }

            m_erc.Rows.Add(rowItem);
        }
        #endregion // Render

        /// <summary>
        /// Подготовка данных
        /// </summary>
        /// <param name="rsAccounts"></param>
        /// <returns></returns>
        private List<ReportLine> Prepare(List<DebtAccount.ItemListRow> rsAccounts)
        {
            // Maps each record to one ReportLine, or skips it. Records that carry JSON are read
            // from the deserialized AccountItem; the others take their name, number and type from
            // the matching account entry and its contact, and their balance and currency from the
            // record.
            var result = new List<ReportLine>();

            foreach (var rsAccount in rsAccounts)
            {
                ReportLine line = new ReportLine();

                // JSON path: an AccountItem with a nonzero AccountItemSubGroup gives no line at
                // all.
                if (rsAccount.HasFKJsonProperty)
                {
                    var accountItem = JsonConvert.DeserializeObject<AccountItem>(rsAccount.AccountItem);
                    if (accountItem.AccountItemSubGroup != 0)
                    {
                        // The skipped record still holds its place in rsAccounts, so the numbers
                        // taken from IndexOf below can have gaps.
                        continue;
                    }
              
                    line.ItemName = rsAccount.AccountName;
                    
                    // The account number is copied only when it is non-empty and differs from the
                    // no-number marker; otherwise the cell stays empty.
                    if (!string.IsNullOrEmpty(accountItem.AccountNumber)
                        && !string.Equals(accountItem.AccountNumber, StringTable.NoAccountNumberMarker()))
                    {
                        line.AccountNumber = accountItem.AccountNumber;
                    }
                    if (!string.IsNullOrEmpty(accountItem.ItemType))
                    {
                        line.ItemType = accountItem.ItemType;
                    }

                    // If parsing fails, TryParse sets Balance to 0, so an unreadable balance is
                    // shown and summed as zero.
                    double.TryParse(accountItem.Balance, out line.Balance);

                    // The currency is stored trimmed and lower-cased, except when it equals
                    // CachedString993, in which case Currency stays empty and the line gets no
                    // suffix.
                    if (!string.IsNullOrEmpty(accountItem.CurrencyName)
                        && string.CompareOrdinal(accountItem.CurrencyName.Trim().ToLower(), StringTable.CachedString993()) != 0)
                    {
                        line.Currency = accountItem.CurrencyName.Trim().ToLower();
                    }
                }
                else
                {
                    // The entry is looked up only for non-IsPO records that have a non-empty
                    // IdOrg; without a match, the name, number and type stay empty.
                    AccountSet.AccountEntry org = null;
                    if (m_rsjs != null && !rsAccount.IsPO() && rsAccount.IdOrg != Guid.Empty)
                    {
                        org = m_rsjs.FirstOrDefault(o => o.IdOrg == rsAccount.IdOrg);
                    }

                    if (org != null)
                    {
                        // With no contact found, ItemName stays empty; otherwise the full Name is
                        // used when IsFakeComJur is set or NameShort is empty.
                        BankContactCollection.ContactRow contact = GetRSOrg(org);

                        if (contact != null)
                        {
                            if (contact.IsFakeComJur() || String.IsNullOrEmpty(contact.NameShort))
                            {
                                line.ItemName = contact.Name;
                            }
                            else
                            {
                                line.ItemName = contact.NameShort;
                            }
                        }

                        // The account number is copied only when the entry is not marked as having
                        // no number and the value is non-empty.
                        if (!org.IsAccountWithoutNumber() && !string.IsNullOrEmpty(org.NumberAccount))
                        {
                            line.AccountNumber = org.NumberAccount;
                        }

                        // The account type is copied only when the entry is not marked as having
                        // no type and the value is non-empty.
                        if (!org.IsAccountTypeWithoutNumber() && !string.IsNullOrEmpty(org.TypeAccount))
                        {
                            line.ItemType = org.TypeAccount;
                        }
                    }

                    // A null value leaves Balance at its default of 0.
                    if (!rsAccount.IsValueEqualsNull())
                    {
                        line.Balance = rsAccount.ValueProperty;
                    }

                    // Same normalization as the JSON path, so currencies from both paths group
                    // together in the footer check.
                    if (!rsAccount.IsCurrencyNameNull()
                        && !string.IsNullOrEmpty(rsAccount.CurrencyName)
                        && string.CompareOrdinal(rsAccount.CurrencyName.Trim().ToLower(), StringTable.CachedString993()) != 0)
                    {
                        line.Currency = rsAccount.CurrencyName.Trim().ToLower();
                    }
                }

                // The number is the record's position in the full input list plus one, not its
                // position among the lines that were kept.
                line.LineNumber = rsAccounts.IndexOf(rsAccount) + 1;

                result.Add(line);
            }

            return result;
        }

        /// <summary>
        /// Returns null when the entry has no contact id. Otherwise it checks the cache, and on a
        /// miss it loads by IdContact and caches the first contact. If the load returns none,
        /// nothing is cached and the next call loads again.
        /// </summary>
        private BankContactCollection.ContactRow GetRSOrg(AccountSet.AccountEntry org)
        {
            if (org.IsIdContactNull() || org.IdContact == Guid.Empty)
            {
                return null;
            }

            var result = m_rsOrgs.FirstOrDefault(o => o.Guid == org.IdContact);
            if (result == null)
            {
                BankContactCollection lstOrgs = AddressRepository.LoadByKey(org.IdContact, null, null);
                if (lstOrgs.Contacts.Any())
                {
                    result = lstOrgs.Contacts[0];
                    m_rsOrgs.Add(result);
                }
            }

            return result;
        }

        #region Доступ

        private Guid RequestSearchId
        {
            get { return m_idRequestSearch; }
            set { m_idRequestSearch = value; }
        }

        #endregion // Доступ

        /// <summary>
        /// One table row. Its strings start empty and its Balance at 0, so any value a source lacks
        /// renders as a blank cell or a zero.
        /// </summary>
        private class ReportLine
        {
            /// <summary>
            /// Номер строки
            /// </summary>
            public int LineNumber;

            /// <summary>
            /// Наименование предмета учета
            /// </summary>
            public string ItemName;

            /// <summary>
            /// Номер счета
            /// </summary>
            public string AccountNumber;

            /// <summary>
            /// Вид счета
            /// </summary>
            public string ItemType;

            /// <summary>
            /// Остаток в валюте
            /// </summary>
            public double Balance;

            /// <summary>
            /// Наименование валюты
            /// </summary>
            public string Currency;

            /// <summary>
            /// Empty strings keep string.IsNullOrEmpty checks and formatting consistent for fields
            /// that Prepare never sets.
            /// </summary>
            public ReportLine()
            {
                ItemName = string.Empty;
                AccountNumber = string.Empty;
                ItemType = string.Empty;
                Currency = string.Empty;
            }
        }
    }
}
