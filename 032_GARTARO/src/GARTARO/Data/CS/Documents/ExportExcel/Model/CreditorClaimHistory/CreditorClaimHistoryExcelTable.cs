/*
 * Builds a worksheet listing repayments of creditors' claims over a period, grouped per claim. The
 * constructor fixes the column layout from the check box states and writes it into static arrays
 * shared by every instance, so the layout is that of the most recently constructed table.
 * PrepeData must run before TableFilling. It folds the flat history records into one row per
 * claim, or per claim group with its co-creditors as sub-rows, caches contacts by id and
 * accumulates the claim and payment totals. TableFilling then writes each row as a block of merged
 * cells while advancing rowIndex, and SetFooter uses that final rowIndex to place the totals line.
 */
using GARTARO.Domain;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ContactDS;
using static OBVEVO.Data.CreditorRegistryDS;
using OBVEVO.Domain.Bank;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using Excel = Microsoft.Office.Interop.Excel;


namespace GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory
{
    public class CreditorClaimHistoryExcelTable : IExportExcelTable
    {
        /// <summary>
        /// Filled on the first read of FileName and reused afterwards, so the name, which includes
        /// the current time, stays the same for the life of the table.
        /// </summary>
        private string _fileName = string.Empty;
        private static string[] columnNames;
        private static double[] columnWidth;
        private readonly Guid manProcId;
        private readonly IEnumerable<HistoryRowExcelModel> histList;
        /// <summary>
        /// Next sheet row to write. TableFilling advances it through the data, and SetFooter writes
        /// on the row where it stops.
        /// </summary>
        private int rowIndex = 0;
        /// <summary>
        /// Sum of claim amounts, added once per output row in PrepeData.
        /// </summary>
        private decimal historyListClaimSumTotal = 0;
        /// <summary>
        /// Sum of every paid amount in the history, with one addition per history record.
        /// </summary>
        private decimal historyListSumTotal = 0;
        private DateTime startPeriodDate;
        private DateTime endPeriodDate;
        private string folderPath;
        private IEnumerable<IExportExcelRow> rows = null;
        private CheckBoxStates _checkBoxStates;

        /// <summary>
        /// Computed once from the procedure's storage folder plus a fixed subfolder name, then
        /// returned from the cache; an empty cached value triggers the lookup again.
        /// </summary>
        public string FolderPath
        {
            get
            {
                if (!string.IsNullOrEmpty(folderPath)) return folderPath;
                return folderPath = Path.Combine(FileStorageBO.GetProcedureFolderPath(manProcId), "Реестр кредиторов");
            }
        }

        public string FileName
        {
            get
            {
                if (string.IsNullOrEmpty(_fileName)) _fileName = GetFileName();
                return _fileName;
            }
        }

        public string[] ColumnNames => columnNames;

        public double[] ColumnWidth => columnWidth;

        public IEnumerable<IExportExcelRow> Rows
        {
            get => rows;
            set => rows = value;
        }

        /// <summary>
        /// The column layout is set here, before any data is prepared, because it depends only on
        /// the check box states.
        /// </summary>
        public CreditorClaimHistoryExcelTable(Guid manProcId, DateTime startPeriodDate, DateTime endPeriodDate, IEnumerable<HistoryRowExcelModel> histList, CheckBoxStates states)
        {
            this.manProcId = manProcId;
            this.startPeriodDate = startPeriodDate;
            this.endPeriodDate = endPeriodDate;
            this.histList = histList;
            _checkBoxStates = states;
            SetColumnsNamesAndWidths();
        }

        /// <summary>
        /// Names and widths are built under the same conditions in the same order, so index i of
        /// one matches index i of the other. With all three options on there are 8 columns and with
        /// none there are 5. The last three are always claim sum, payment date and payment sum,
        /// which SetFooter relies on.
        /// </summary>
        private void SetColumnsNamesAndWidths()
        {
            List<string> names = new List<string>()
            {
                "Очередь",
                "Кредитор"
            };

            if (_checkBoxStates.isInnChecked)
                names.Add("ИНН");
            if (_checkBoxStates.isOgrnChecked)
                names.Add("ОГРН(ИП)");
            if (_checkBoxStates.isBankDetailsChecked)
                names.Add("Банковские реквизиты");

            names.Add("Сумма требования");
            names.Add("Дата погашения");
            names.Add("Сумма погашения");

            columnNames = names.ToArray();

            List<double> widths = new List<double>()
            {
                36,
                58
            };

            if (_checkBoxStates.isInnChecked)
                widths.Add(22);
            if (_checkBoxStates.isOgrnChecked)
                widths.Add(22);
            if (_checkBoxStates.isBankDetailsChecked)
                widths.Add(65);

            widths.Add(22);
            widths.Add(16);
            widths.Add(22);

            columnWidth = widths.ToArray();
        }

        private string GetFileName()
        {
            // The trailing seconds and milliseconds of the current time, for example 05123 at
            // 12:34:05.123, keep exports for the same period apart.
            return $"Список_погашений_РТК_с_{startPeriodDate.ToShortDateString()}_по_{endPeriodDate.ToShortDateString()}_{DateTime.Now.ToString("ssfff")}.xlsx";
        }

        /// <summary>
        /// An empty id gives null without a lookup. A cached contact is returned directly;
        /// otherwise the contact is loaded and its first row is cached. When nothing is found, null
        /// is returned and nothing is cached, so the next call for that id loads again.
        /// </summary>
        public static ContactRow GetContactRow(Dictionary<Guid, ContactRow> contacts, Guid contactId)
        {
            if (contactId == Guid.Empty)
                return null;

            ContactRow contactRow = null;
            if (contacts.ContainsKey(contactId))
                contactRow = contacts[contactId];
            else
            {
                ContactDS contactDS = ContactBO.GetById(contactId);
                if (contactDS.Contact.Any())
                {
                    contactRow = contactDS.Contact.First();
                    contacts.Add(contactId, contactRow);
                }
            }
            return contactRow;
        }

        /// <summary>
        /// A null contact gives an empty name, and a short name that is non-null and non-empty wins
        /// over ContactFullName.
        /// </summary>
        public static string GetContactName(ContactRow contactRow)
        {
            if (contactRow == null)
                return string.Empty;
            if (!(contactRow.IsshortnameNull() || string.IsNullOrEmpty(contactRow.shortname)))
                return contactRow.shortname;
            return contactRow.ContactFullName;
        }

        /// <summary>
        /// For structured details each field is set to empty when it is null or empty. The
        /// missing-data text is returned when all five fields end up empty, or when the
        /// unstructured requisites are null or empty. A null contact gives an empty string, not
        /// that text.
        /// </summary>
        public static string GetBankAccountDetails(ContactRow contactRow)
        {
            if (contactRow == null)
                return string.Empty;
            if (contactRow.bank_is_structured)
            {
                BankDetailsInfo bankDetails = new BankDetailsInfo();
                bankDetails.PaymentAccount = (contactRow.Isbank_schetNull() || string.IsNullOrEmpty(contactRow.bank_schet)) ? string.Empty : contactRow.bank_schet;
                bankDetails.Branch = (contactRow.Isbank_branch_nameNull() || string.IsNullOrEmpty(contactRow.bank_branch_name)) ? string.Empty : contactRow.bank_branch_name;
                bankDetails.Name = (contactRow.Isbank_nameNull() || string.IsNullOrEmpty(contactRow.bank_name)) ? string.Empty : contactRow.bank_name;
                bankDetails.BIK = (contactRow.Isbank_bikNull() || string.IsNullOrEmpty(contactRow.bank_bik)) ? string.Empty : contactRow.bank_bik;
                bankDetails.CorrespondentAccount = (contactRow.Isbank_korrschetNull() || string.IsNullOrEmpty(contactRow.bank_korrschet)) ? string.Empty : contactRow.bank_korrschet;
                if (string.IsNullOrEmpty(bankDetails.PaymentAccount) &&
                    string.IsNullOrEmpty(bankDetails.Branch) &&
                    string.IsNullOrEmpty(bankDetails.Name) &&
                    string.IsNullOrEmpty(bankDetails.BIK) &&
                    string.IsNullOrEmpty(bankDetails.CorrespondentAccount))
                {
                    return "Не хватает данных";
                }
                return bankDetails.ToString();
            }
            else
            {
                if (contactRow.Isbank_requisitesNull() || string.IsNullOrEmpty(contactRow.bank_requisites))
                    return "Не хватает данных";
                return contactRow.bank_requisites;
            }
        }

        /// <summary>
        /// storage holds one output row per claim id, claimGroups holds one per claim group id, and
        /// contacts caches the contacts loaded during this call. Each history record either reuses
        /// an existing row or creates one, then always appends its payment, so every row ends with
        /// at least one history line.
        /// </summary>
        public void PrepeData()
        {
            Dictionary<Guid, CreditorClaimHistoryExcelRow> storage = new Dictionary<Guid, CreditorClaimHistoryExcelRow>();
            Dictionary<Guid, ContactRow> contacts = new Dictionary<Guid, ContactRow>();
            Dictionary<Guid, CreditorClaimHistoryExcelRow> claimGroups = new Dictionary<Guid, CreditorClaimHistoryExcelRow>();
            foreach (HistoryRowExcelModel histRow in histList)
            {
                CreditorClaimHistoryExcelRow row = null;
                // A claim already seen only gets another payment line; its claim sum is not added
                // again.
                if (storage.ContainsKey(histRow.ClaimId))
                    row = storage[histRow.ClaimId];
                else
                if (histRow.ClaimGroupId != default(Guid))
                {
                    // A further claim of a group already seen is folded into the group's row: its
                    // payment is appended, but neither its claim sum nor its own claim id is
                    // recorded. For example, claims 2 and 3 of group G paid 30 and 20 give one row
                    // with two payment lines, and only claim 2's sum counts toward the total.
                    if (claimGroups.ContainsKey(histRow.ClaimGroupId))
                        row = claimGroups[histRow.ClaimGroupId];
                    else
                    {
                        // In the grouped case INN and OGRN come from the history record, while in
                        // the ungrouped case below they come from the contact.
                        ContactRow contactRow = GetContactRow(contacts, histRow.ContactId);
                        row = new CreditorClaimHistoryExcelRow
                        {
                            ClaimQueue = CreditorClaimHistoryExcelRow.GetQueueValue(histRow.ClaimQueue, histRow.ClaimPart, histRow.IsBuilder),
                            CreditorName = GetContactName(contactRow),                                                               //В выгрузке нужно использовать шортнейм!
                            INN = string.IsNullOrEmpty(histRow.INN) ? "Не хватает данных" : histRow.INN,
                            OGRN = string.IsNullOrEmpty(histRow.OGRN) ? "Не хватает данных" : histRow.OGRN,
                            BankAccountDetails = GetBankAccountDetails(contactRow),
                            ClaimSum = histRow.ClaimSum
                        };

                        // Every claim of the group other than the current one becomes a
                        // co-creditor sub-row. A contact that cannot be found still gives a
                        // sub-row with only the prefix, the missing-data text for INN and OGRN,
                        // and empty bank details.
                        CreditorRegistryDS claimDS = CreditorClaimBO.GetByClaimGroupId(histRow.ClaimGroupId);
                        foreach (CreditorClaimRow claim in claimDS.CreditorClaim)
                        {
                            if (claim.claim_id != histRow.ClaimId)
                            {
                                contactRow = GetContactRow(contacts, claim._contact_id);
                                CreditorClaimHistoryExcelRow subRow = new CreditorClaimHistoryExcelRow
                                {
                                    CreditorName = $"(сокредитор) {GetContactName(contactRow)}",
                                    INN = string.IsNullOrEmpty(contactRow?.inn) ? "Не хватает данных" : contactRow.inn,
                                    OGRN = string.IsNullOrEmpty(contactRow?.ogrn) ? "Не хватает данных" : contactRow.ogrn,
                                    BankAccountDetails = GetBankAccountDetails(contactRow)
                                };
                                row.ClaimGropList.Add(subRow);
                            }
                        }
                        // The row is registered under both the claim id and the group id, so later
                        // records reach it by either key.
                        storage.Add(histRow.ClaimId, row);
                        claimGroups.Add(histRow.ClaimGroupId, row);
                        historyListClaimSumTotal += histRow.ClaimSum;
                    }
                }
                else
                {
                    ContactRow contactRow = GetContactRow(contacts, histRow.ContactId);
                    row = new CreditorClaimHistoryExcelRow
                    {
                        ClaimQueue = CreditorClaimHistoryExcelRow.GetQueueValue(histRow.ClaimQueue, histRow.ClaimPart, histRow.IsBuilder),
                        CreditorName = GetContactName(contactRow),                                                            //В выгрузке нужно использовать шортнейм!
                        INN = string.IsNullOrEmpty(contactRow?.inn) ? "Не хватает данных" : contactRow.inn,
                        OGRN = string.IsNullOrEmpty(contactRow?.ogrn) ? "Не хватает данных" : contactRow.ogrn,
                        BankAccountDetails = GetBankAccountDetails(contactRow),
                        ClaimSum = histRow.ClaimSum
                    };
                    storage.Add(histRow.ClaimId, row);
                    historyListClaimSumTotal += histRow.ClaimSum;
                }
                row.HistoryList.Add(new HistoryExcelRow { Date = histRow.PaidDate, Sum = histRow.PaidSum });
                historyListSumTotal += histRow.PaidSum;
            }
            // Rows is a deferred query over storage ordered by ClaimQueue, so it is evaluated
            // again each time TableFilling enumerates it.
            Rows = storage.Select(_ => _.Value).OrderBy(_ => _.ClaimQueue);
        }

        /// <summary>
        /// Returns false on every call, because this table formats its cells inside TableFilling.
        /// </summary>
        public bool ApplyCellFormatAndSetValue(Excel.Range formatRange, object excelRow)
        {
            return false;
        }

        public bool TableFilling(Action<string, int> TraceProgress, Excel.Worksheet workSheet)
        {
            //Формируем шапку
            Excel.Range format = workSheet.Range[workSheet.Cells[1, 1], workSheet.Cells[1, 6]];
            format.Font.Bold = true;

            //Формируем тело таблицы
            int rowNum = 2;
            // Each output row advances progress by 50 / (rows + 1) percent, so 9 rows give 5 per
            // row.
            double rowCount = 50.0 / (Rows.Count() + 1); //Тут мы берем только 50%, потому что остальная работа будет проводиться потом
            // Row 1 is the header, so data starts on sheet row 2. From here rowNum counts rows
            // only for progress, while rowIndex tracks the position on the sheet.
            rowIndex = rowNum;
            foreach (CreditorClaimHistoryExcelRow row in Rows.Cast<CreditorClaimHistoryExcelRow>())
            {
                int colIndex = 1;
                int histRowsCount = row.HistoryList.Count();
                int claimRowsCount = row.ClaimGropList.Count();
                //Очередь
                Excel.Range format1 = workSheet.Range[workSheet.Cells[rowIndex, colIndex], workSheet.Cells[rowIndex + histRowsCount + claimRowsCount - 1, colIndex]];
                format1.Merge();
                format1.VerticalAlignment = Excel.Constants.xlCenter;
                format1.HorizontalAlignment = Excel.Constants.xlCenter;
                format1.Value = row.ClaimQueue;
                colIndex++;

                //Кредитор
                Excel.Range format2 = workSheet.Range[workSheet.Cells[rowIndex, colIndex], workSheet.Cells[rowIndex + histRowsCount - 1, colIndex]];
                format2.Merge();
                format2.VerticalAlignment = Excel.Constants.xlCenter;
                format2.HorizontalAlignment = Excel.Constants.xlLeft;
                format2.Value = row.CreditorName;
                colIndex++;

                if (_checkBoxStates.isInnChecked)
                {
                    //ИНН
                    Excel.Range format3 = workSheet.Range[workSheet.Cells[rowIndex, colIndex], workSheet.Cells[rowIndex + histRowsCount - 1, colIndex]];
                    format3.Merge();
                    format3.VerticalAlignment = Excel.Constants.xlCenter;
                    format3.HorizontalAlignment = Excel.Constants.xlLeft;
                    // The text format keeps digit strings such as INN as written instead of
                    // turning them into numbers.
                    format3.NumberFormat = "@";
                    string inn = row.INN;
                    format3.Value = inn;
                    colIndex++;
                }

                if (_checkBoxStates.isOgrnChecked)
                {
                    //ОГРН
                    Excel.Range format4 = workSheet.Range[workSheet.Cells[rowIndex, colIndex], workSheet.Cells[rowIndex + histRowsCount - 1, colIndex]];
                    format4.Merge();
                    format4.VerticalAlignment = Excel.Constants.xlCenter;
                    format4.HorizontalAlignment = Excel.Constants.xlLeft;
                    format4.NumberFormat = "@";
                    string ogrn = row.OGRN;
                    format4.Value = ogrn;
                    colIndex++;
                }

                if (_checkBoxStates.isBankDetailsChecked)
                {
                    //Банковские реквизиты
                    Excel.Range format5 = workSheet.Range[workSheet.Cells[rowIndex, colIndex], workSheet.Cells[rowIndex + histRowsCount - 1, colIndex]];
                    format5.Merge();
                    format5.VerticalAlignment = Excel.Constants.xlTop;
                    format5.HorizontalAlignment = Excel.Constants.xlLeft;
                    format5.Value = row.BankAccountDetails;
                    colIndex++;
                }

                //Сумма требования
                Excel.Range format6 = workSheet.Range[workSheet.Cells[rowIndex, colIndex], workSheet.Cells[rowIndex + histRowsCount + claimRowsCount - 1, colIndex]];
                format6.Merge();
                // The number format is applied to the entire column, so it is set again for every
                // row.
                format6.EntireColumn.NumberFormat = "#,0.00";
                format6.VerticalAlignment = Excel.Constants.xlCenter;
                format6.HorizontalAlignment = Excel.Constants.xlRight;
                format6.Value = row.ClaimSum;
                colIndex++;

                // This is the record written last, the earliest date in the descending order, so the
                // extra merge lands on the final history line.
                HistoryExcelRow lastHistoryRow = row.HistoryList.OrderByDescending(_ => _.Date).Last(); //Берем последнюю запись в истории погашений
                foreach (HistoryExcelRow hisRow in row.HistoryList.OrderByDescending(_ => _.Date)) //Выгружаем данные по дате в убывающем порядке
                {
                    int rec = 0;
                    if (lastHistoryRow == hisRow) //Когда мы дошли до последней записи истории, то тут будет лежать количество субордов и оно будет учтено при смещении ячеек
                        rec = claimRowsCount;
                    //Дата
                    Excel.Range format7 = workSheet.Range[workSheet.Cells[rowIndex, colIndex], workSheet.Cells[rowIndex + rec, colIndex]];
                    format7.Merge();
                    format7.EntireColumn.NumberFormat = "DD/MM/YYYY";
                    format7.VerticalAlignment = Excel.Constants.xlCenter;
                    format7.HorizontalAlignment = Excel.Constants.xlRight;
                    format7.Value = hisRow.Date;

                    //Сумма погашения
                    Excel.Range format8 = workSheet.Range[workSheet.Cells[rowIndex, colIndex + 1], workSheet.Cells[rowIndex + rec, colIndex + 1]];
                    format8.Merge();
                    format8.EntireColumn.NumberFormat = "#,0.00";
                    format8.VerticalAlignment = Excel.Constants.xlCenter;
                    format8.HorizontalAlignment = Excel.Constants.xlRight;
                    format8.Value = hisRow.Sum;
                    rowIndex++;
                }
                //Для субордов
                foreach (CreditorClaimHistoryExcelRow rec in row.ClaimGropList)
                {
                    // Sub-rows start at column 2 because the queue cell is already merged across
                    // these lines. They fill only the creditor column and the optional columns,
                    // under the same check box conditions as the header, so each value lands under
                    // its title.
                    int subColIndex = 2;
                    Excel.Range formatSub1 = (Excel.Range)workSheet.Cells[rowIndex, subColIndex];
                    formatSub1.VerticalAlignment = Excel.Constants.xlCenter;
                    formatSub1.HorizontalAlignment = Excel.Constants.xlLeft;
                    formatSub1.Value = rec.CreditorName;
                    subColIndex++;

                    if (_checkBoxStates.isInnChecked)
                    {
                        Excel.Range formatSub3 = (Excel.Range)workSheet.Cells[rowIndex, subColIndex];
                        formatSub3.VerticalAlignment = Excel.Constants.xlTop;
                        formatSub3.HorizontalAlignment = Excel.Constants.xlLeft;
                        formatSub3.NumberFormat = "@";
                        formatSub3.Value = rec.INN;
                        subColIndex++;
                    }

                    if (_checkBoxStates.isOgrnChecked)
                    {
                        Excel.Range formatSub4 = (Excel.Range)workSheet.Cells[rowIndex, subColIndex];
                        formatSub4.VerticalAlignment = Excel.Constants.xlTop;
                        formatSub4.HorizontalAlignment = Excel.Constants.xlLeft;
                        formatSub4.NumberFormat = "@";
                        formatSub4.Value = rec.OGRN;
                        subColIndex++;
                    }

                    if (_checkBoxStates.isBankDetailsChecked)
                    {
                        Excel.Range formatSub5 = (Excel.Range)workSheet.Cells[rowIndex, subColIndex];
                        formatSub5.VerticalAlignment = Excel.Constants.xlTop;
                        formatSub5.HorizontalAlignment = Excel.Constants.xlLeft;
                        formatSub5.Value = rec.BankAccountDetails;
                    }
                    rowIndex++;
                }


                // Progress is reported once per output row, not once per sheet line.
                TraceProgress("Заполняем Excel данными", ExportExcelController.GetPosProgress(rowCount, rowNum++));
            }
            // The footer goes on the line rowIndex points to after the last block, one line past
            // the data.
            SetFooter(workSheet);

            //Размечаем границы для всей таблицы
            TraceProgress("Размечаем границы", 90);
            // The bordered range runs from the header through the footer line, which SetFooter
            // leaves at rowIndex, and across exactly the configured number of columns.
            Excel.Range allrange = workSheet.Range[workSheet.Cells[1, 1], workSheet.Cells[rowIndex, columnNames.Length]];
            allrange.EntireColumn.AutoFit();
            Excel.Borders border = allrange.Borders;
            border.LineStyle = Excel.XlLineStyle.xlContinuous;
            border.Weight = 2.0;

            workSheet.Cells.Font.Size = 11;
            workSheet.Cells.WrapText = true;
            return true;
        }

        public void SetFooter(Excel.Worksheet workSheet)
        {
            // Counts the columns before the last three. With 8 columns this is 5: the label merges
            // across columns 1 to 5, the claim total goes in column 6 under claim sum, and the
            // payment total goes in column 8, leaving the date column empty.
            int rowIndexRecord = columnNames.Length - 3;
            Excel.Range format1 = workSheet.Range[workSheet.Cells[rowIndex, 1], workSheet.Cells[rowIndex, rowIndexRecord]];
            format1.Merge();
            format1.HorizontalAlignment = Excel.Constants.xlRight;
            format1.Value = "Итого:";

            ExportExcelController.ApplyDefaultCellFormatAndSetValue(workSheet.Cells[rowIndex, rowIndexRecord + 1], historyListClaimSumTotal);
            ExportExcelController.ApplyDefaultCellFormatAndSetValue(workSheet.Cells[rowIndex, rowIndexRecord + 3], historyListSumTotal);
            workSheet.Range[workSheet.Cells[rowIndex, 1], workSheet.Cells[rowIndex, rowIndexRecord + 3]].Font.Bold = true;
        }
    }
}
